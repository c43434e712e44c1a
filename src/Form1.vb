' Runs the whole tracker from one form: it builds every control in code, then keeps each music
' record as an XML file in a folder on drive C named after the title label, and lists that
' folder's files as buttons on the right. Saving writes the twelve text boxes to a file named from
' the first three fields; clicking a listed record reads it back into the same boxes and also
' writes print.txt. Every reader and writer finds a field by its label text with spaces turned to
' underscores, so the labels set in Form1_Load act as the XML schema. Saving first calls
' check_key, which sets the shared valid_key flag that decides whether the write may go ahead once
' ten records exist. Print, export and email each build a text, HTML or mailto document from the
' same fields and hand it to the shell.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions

Public Class Form1

    ''' <summary>
    ''' Result of the last check_key call, read only by ButtonSubmit_Click; it is set before each
    ''' save, so its starting value only matters if a save path ever skips check_key.
    ''' </summary>
    Private valid_key As Boolean = True

    ''' <summary>
    ''' Lays out the form, handles the first-run key prompt, shows the banner when no key file
    ''' exists and fills the file list. Layout must finish before the storage folder is used,
    ''' because the folder path comes from LabelApp.Text, which is set here.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = New System.Drawing.Size(1000, 800)
        Me.AutoScroll = True
        Me.WindowState = FormWindowState.Maximized

        Me.Text = "Music Listening Tracker"
        ' Every menu item shares MenuClick, which tells them apart by their text, so these
        ' captions, ampersands included, must match the Case strings there exactly.
        Dim InfoMenu As New MainMenu()
        Dim Fileitem As New MenuItem("File")
        Fileitem.MenuItems.Add("&Print Current Record", New EventHandler(AddressOf MenuClick))
        Fileitem.MenuItems.Add("Print All &Data", New EventHandler(AddressOf MenuClick))
        Fileitem.MenuItems.Add("&Export All Data", New EventHandler(AddressOf MenuClick))
        Fileitem.MenuItems.Add("E&xit", New EventHandler(AddressOf MenuClick))
        InfoMenu.MenuItems.Add(Fileitem)
        Dim Promoitem As New MenuItem("Other products from EvraNo")
        Promoitem.MenuItems.Add("&DeskTop Health Records", New EventHandler(AddressOf MenuClick))
        Promoitem.MenuItems.Add("&IntelliCustomResumes", New EventHandler(AddressOf MenuClick))
        Promoitem.MenuItems.Add("&Home Maintenance Records", New EventHandler(AddressOf MenuClick))
        Promoitem.MenuItems.Add("&Full List of over 50 applications", New EventHandler(AddressOf MenuClick))
        InfoMenu.MenuItems.Add(Promoitem)
        Me.Menu = InfoMenu


        ' This text is also the folder name, the XML root element name (spaces to underscores) and
        ' the heading of printed and exported output, so changing it moves the data store and
        ' hides existing records.
        Me.LabelApp.Text = "Music Listening Tracker"
        LabelApp.Size = New Size(350, 20)
        LabelApp.Location = New Point(25, 30)
        LabelApp.Font = New System.Drawing.Font("Arial", 12, FontStyle.Bold)
        Me.Controls.Add(LabelApp)


        Dim lblMsg As New Label()
        lblMsg.Text = "Start typing your info in form below and Click Save"
        lblMsg.Size = New Size(250, 20)
        lblMsg.ForeColor = Color.Red
        lblMsg.Location = New Point(25, 50)
        Me.Controls.Add(lblMsg)

        ' Fields 4, 5 and 6 carry the red asterisk because save and attach refuse to run while any
        ' of them is empty and because they make up the record file name.
        Label4.Text = "My Name"
        LabelReq4.Text = "* "
        LabelReq4.Size = New Size(10, 20)
        LabelReq4.ForeColor = Color.Red
        LabelReq4.Location = New Point(15, 80)
        Me.Controls.Add(LabelReq4)
        Label4.Size = New Size(200, 20)
        Label4.Location = New Point(25, 80)
        TextBox4.Size = New Size(400, 20)
        TextBox4.Location = New Point(250, 80)
        Me.Controls.Add(Label4)
        Me.Controls.Add(TextBox4)
        Label5.Text = "Song Name"
        LabelReq5.Text = "* "
        LabelReq5.Size = New Size(10, 20)
        LabelReq5.ForeColor = Color.Red
        LabelReq5.Location = New Point(15, 110)
        Me.Controls.Add(LabelReq5)
        Label5.Size = New Size(200, 20)
        Label5.Location = New Point(25, 110)
        TextBox5.Size = New Size(400, 20)
        TextBox5.Location = New Point(250, 110)
        Me.Controls.Add(Label5)
        Me.Controls.Add(TextBox5)
        Label6.Text = "Album"
        LabelReq6.Text = "* "
        LabelReq6.Size = New Size(10, 20)
        LabelReq6.ForeColor = Color.Red
        LabelReq6.Location = New Point(15, 140)
        Me.Controls.Add(LabelReq6)
        Label6.Size = New Size(200, 20)
        Label6.Location = New Point(25, 140)
        TextBox6.Size = New Size(400, 20)
        TextBox6.Location = New Point(250, 140)
        Me.Controls.Add(Label6)
        Me.Controls.Add(TextBox6)
        Label7.Text = "Artist name"
        Label7.Size = New Size(200, 20)
        Label7.Location = New Point(25, 170)
        TextBox7.Size = New Size(400, 20)
        TextBox7.Location = New Point(250, 170)
        Me.Controls.Add(Label7)
        Me.Controls.Add(TextBox7)
        Label8.Text = "Type of Music"
        Label8.Size = New Size(200, 20)
        Label8.Location = New Point(25, 200)
        TextBox8.Size = New Size(400, 20)
        TextBox8.Location = New Point(250, 200)
        Me.Controls.Add(Label8)
        Me.Controls.Add(TextBox8)
        Label9.Text = "Date first heard"
        Label9.Size = New Size(200, 20)
        Label9.Location = New Point(25, 230)
        TextBox9.Size = New Size(400, 20)
        TextBox9.Location = New Point(250, 230)
        Me.Controls.Add(Label9)
        Me.Controls.Add(TextBox9)
        Label10.Text = "Recommended By"
        Label10.Size = New Size(200, 20)
        Label10.Location = New Point(25, 260)
        TextBox10.Size = New Size(400, 20)
        TextBox10.Location = New Point(250, 260)
        Me.Controls.Add(Label10)
        Me.Controls.Add(TextBox10)
        Label11.Text = "My rating"
        Label11.Size = New Size(200, 20)
        Label11.Location = New Point(25, 290)
        TextBox11.Size = New Size(400, 20)
        TextBox11.Location = New Point(250, 290)
        Me.Controls.Add(Label11)
        Me.Controls.Add(TextBox11)
        Label12.Text = "Select to play in event or party"
        Label12.Size = New Size(200, 20)
        Label12.Location = New Point(25, 320)
        TextBox12.Size = New Size(400, 20)
        TextBox12.Location = New Point(250, 320)
        Me.Controls.Add(Label12)
        Me.Controls.Add(TextBox12)
        Label13.Text = "Event name"
        Label13.Size = New Size(200, 20)
        Label13.Location = New Point(25, 350)
        TextBox13.Size = New Size(400, 20)
        TextBox13.Location = New Point(250, 350)
        Me.Controls.Add(Label13)
        Me.Controls.Add(TextBox13)

        Label14.Text = "Memorable lyrics"
        Label14.Size = New Size(200, 20)
        Label14.Location = New Point(25, 380)
        TextBox14.Size = New Size(400, 20)
        TextBox14.Location = New Point(250, 380)
        ' Size is set again after Multiline, because a single-line box keeps its height at one
        ' line; only after Multiline is set does the 60-pixel height take effect.
        TextBox14.Multiline = True
        TextBox14.Size = New Size(400, 60)
        TextBox14.ScrollBars = ScrollBars.Vertical
        TextBox14.AcceptsReturn = True
        Me.Controls.Add(Label14)
        Me.Controls.Add(TextBox14)
        Label15.Text = "Comments"
        Label15.Size = New Size(200, 20)
        Label15.Location = New Point(25, 450)
        TextBox15.Size = New Size(400, 20)
        TextBox15.Location = New Point(250, 450)
        TextBox15.Multiline = True
        TextBox15.Size = New Size(400, 60)
        TextBox15.ScrollBars = ScrollBars.Vertical
        TextBox15.AcceptsReturn = True
        Me.Controls.Add(Label15)
        Me.Controls.Add(TextBox15)
        LabelErr.Size = New Size(600, 20)
        LabelErr.ForeColor = Color.Red
        LabelErr.Location = New Point(15, 520)
        Me.Controls.Add(LabelErr)
        ' The buttons are locals, reachable afterwards only through Controls and their handlers,
        ' so nothing else in the class refers to them by name.
        Dim SubmitButton As New System.Windows.Forms.Button
        Dim ResetButton As New System.Windows.Forms.Button
        Dim DeleteButton As New System.Windows.Forms.Button
        Dim AttachButton As New System.Windows.Forms.Button
        Dim EmailButton As New System.Windows.Forms.Button
        Dim ExportButton As New System.Windows.Forms.Button
        ' Enter in the one-line boxes triggers Save; the two multiline boxes accept Enter as a new
        ' line.
        AcceptButton = SubmitButton


        SubmitButton.Text = "Save"
        SubmitButton.Size = New System.Drawing.Size(70, 30)
        SubmitButton.Location = New System.Drawing.Point(25, 550)
        Me.Controls.Add(SubmitButton)
        AddHandler SubmitButton.Click, New System.EventHandler(AddressOf Me.ButtonSubmit_Click)

        ResetButton.Text = "Reset"
        ResetButton.Size = New System.Drawing.Size(70, 30)
        ResetButton.Location = New System.Drawing.Point(100, 550)
        Me.Controls.Add(ResetButton)
        AddHandler ResetButton.Click, New System.EventHandler(AddressOf Me.ButtonReset_Click)

        DeleteButton.Text = "Delete Current Record"
        DeleteButton.Size = New System.Drawing.Size(150, 30)
        DeleteButton.Location = New System.Drawing.Point(175, 550)
        Me.Controls.Add(DeleteButton)
        AddHandler DeleteButton.Click, New System.EventHandler(AddressOf Me.ButtonDelete_Click)

        AttachButton.Text = "Attach a file to Current Record"
        AttachButton.Size = New System.Drawing.Size(200, 30)
        AttachButton.Location = New System.Drawing.Point(330, 550)
        Me.Controls.Add(AttachButton)
        AddHandler AttachButton.Click, New System.EventHandler(AddressOf Me.ButtonAttach_Click)

        EmailButton.Text = "Email Current Record"
        EmailButton.Size = New System.Drawing.Size(150, 30)
        EmailButton.Location = New System.Drawing.Point(25, 580)
        Me.Controls.Add(EmailButton)
        AddHandler EmailButton.Click, New System.EventHandler(AddressOf Me.ButtonEmail_Click)


        ExportButton.Text = "Show all Records"
        ExportButton.Size = New System.Drawing.Size(150, 30)
        ExportButton.Location = New System.Drawing.Point(190, 580)
        Me.Controls.Add(ExportButton)
        AddHandler ExportButton.Click, New System.EventHandler(AddressOf Me.Exportalldata)


        labelH.Text = "Saved Information List (Click below to load)"
        labelH.Size = New Size(400, 20)
        labelH.Location = New Point(650, 30)
        labelH.Font = New System.Drawing.Font("Arial", 10, FontStyle.Bold)
        Me.Controls.Add(labelH)

        Dim labelHexpln As New Label()
        labelHexpln.Text = "(attachments are shown in blue)"
        labelHexpln.Size = New Size(400, 20)
        labelHexpln.Location = New Point(650, 50)
        labelHexpln.Font = New System.Drawing.Font("Arial", 8)
        Me.Controls.Add(labelHexpln)


        ' A fixed 600-pixel high column beside the input fields that ListFiles clears and refills
        ' with one button per stored file.
        panel1.Size = New Size(350, 600)
        panel1.Location = New Point(650, 70)
        panel1.BorderStyle = BorderStyle.Fixed3D
        panel1.BackColor = Color.Khaki
        panel1.AutoScroll = True
        ' TopDown without wrapping, with AutoScroll, stacks the file buttons in one column and adds
        ' a scroll bar when they exceed 600 pixels.
        panel1.FlowDirection = FlowDirection.TopDown
        panel1.WrapContents = False
        Me.Controls.Add(panel1)

        labelcopy.Text = "© 2008 EvraNo LLC, All Rights Reserved."
        labelcopy.Size = New Size(300, 20)
        labelcopy.Location = New Point(25, 640)
        labelcopy.Font = New System.Drawing.Font("Arial", 8)
        Me.Controls.Add(labelcopy)

        linkl.Text = "www.EvraNo.example"
        linkl.Size = New Size(500, 40)
        linkl.Location = New Point(25, 660)
        linkl.Font = New System.Drawing.Font("Arial", 10)
        Me.Controls.Add(linkl)
        AddHandler linkl.Click, New EventHandler(AddressOf Linkl_Click)

        ' Forward slashes work as separators on Windows, so this gives the folder "C:/Music
        ' Listening Tracker" that every method in the class rebuilds the same way.
        Dim main_directory As String = "C:/" & LabelApp.Text

        ' A missing folder is taken as the first run, so the key prompt and the record-limit
        ' notice show only then, or again if the folder is deleted.
        If Not System.IO.Directory.Exists(main_directory) Then
            System.IO.Directory.CreateDirectory(main_directory)
            Dim fullv As Boolean = False

            ' A key accepted here is written to key/key.txt; a refused or skipped key writes
            ' nothing and leaves check_key to ask again once the record limit is reached.
            Dim key_string As String = InputBox("If you have a key code for the FULL Edition, please enter it now. Else click Cancel to continue to Express Edition.")
            ' A key must be eleven numeric characters; the first five and the last six are read as
            ' two Integers by implicit string conversion.
            If IsNumeric(key_string) And key_string.Length = 11 Then
                Dim code1, code2, code3 As Integer
                code1 = key_string.Substring(0, 5)
                code2 = key_string.Substring(5, 6)
                ' The product is divided with floating-point division and then rounded to Integer
                ' on assignment, and that rounded value must equal the six trailing digits.
                code3 = ((code1 * 77) / 61)
                If code3.Equals(code2) Then
                    ' The key file is written only if none exists yet, so an earlier accepted key
                    ' is never overwritten from this prompt.
                    If Not File.Exists(main_directory & "/key/key.txt") Then
                        If Not System.IO.Directory.Exists(main_directory & "/key") Then
                            System.IO.Directory.CreateDirectory(main_directory & "/key")
                        End If
                        fullv = True
                        Dim fs9 As FileStream = New FileStream(main_directory & "/key/key.txt", FileMode.OpenOrCreate, FileAccess.Write)
                        Dim sw9 As StreamWriter = New StreamWriter(fs9)
                        sw9.WriteLine(key_string)
                        sw9.Close()
                        fs9.Close()
                    End If
                End If
            End If

            ' fullv is True only after a key passed the check and the file was written in this
            ' same run.
            If Not fullv Then
                MsgBox("Note:- This Express Edition can be used as long as you wish, but can save only upto 10 data records. You can choose to upgrade to an unlimited version from http://www.EvraNo.example ")
            End If
        End If

        ' Without a key file, a 29-pixel-high browser strip is placed at the top of the form and
        ' loads the banner page; with a key file this block is skipped.
        If Not File.Exists(main_directory & "/key/key.txt") Then

            Dim WebBrowser1 As WebBrowser = New WebBrowser()
            WebBrowser1.Size = New System.Drawing.Size(1000, 29)
            WebBrowser1.Location = New System.Drawing.Point(0, 0)
            WebBrowser1.ScrollBarsEnabled = False
            WebBrowser1.Navigate("http://www.EvraNo.example/ads/express.aspx?id=MLTE")
            Me.Controls.Add(WebBrowser1)

        End If


        ' The list is filled last, after the folder is sure to exist.
        ListFiles(sender, e)

    End Sub

    ''' <summary>
    ''' Sets valid_key for the next save. Below ten records it is always True; at ten or more it
    ''' needs a key that passes the same arithmetic check as Form1_Load, taken from key/key.txt or,
    ''' if that file is missing, from a prompt.
    ''' </summary>
    Private Sub check_key()
        Dim main_directory As String = "C:/" & LabelApp.Text

        If Not System.IO.Directory.Exists(main_directory) Then
            System.IO.Directory.CreateDirectory(main_directory)
        End If

        Dim di As New System.IO.DirectoryInfo(main_directory)
        ' Only top-level .xml files count, so attachments and the key subfolder do not use up the
        ' limit.
        Dim fiArr As System.IO.FileInfo() = di.GetFiles("*.xml")
        valid_key = True
        ' More than nine means ten or more exist: with 9 records the tenth save passes without a
        ' key, and with 10 any further save, overwriting an existing record included, goes through
        ' the key check.
        If fiArr.Length > 9 Then
            Dim key_string As String
            Dim file_exists As Boolean = File.Exists(main_directory & "/key/key.txt")
            ' A stored key is re-checked on every save past the limit, so a key file that fails
            ' the check blocks saving just as a typed key would.
            If file_exists Then
                Dim fs8 As FileStream = New FileStream(main_directory & "/key/key.txt", FileMode.Open, FileAccess.Read)
                Dim sr8 As StreamReader = New StreamReader(fs8)
                sr8.BaseStream.Seek(0, SeekOrigin.Begin)
                key_string = sr8.ReadLine()
                sr8.Close()
                fs8.Close()
            Else
                ' The prompt appears on each save past the limit until a passing key is written to
                ' disk.
                key_string = InputBox("Max limit reached for Express Edition. To save additional data records, please enter a valid key by purchasing this software from www.EvraNo.example")
            End If
            ' Same format rule as at first run: eleven numeric characters, split into a five-digit
            ' and a six-digit Integer.
            If IsNumeric(key_string) And key_string.Length = 11 Then
                Dim code1, code2, code3 As Integer
                code1 = key_string.Substring(0, 5)
                code2 = key_string.Substring(5, 6)
                code3 = ((code1 * 77) / 61)
                ' The rounded product of the first part by 77 over 61 must equal the second part
                ' for the save to be allowed.
                If Not code3.Equals(code2) Then
                    MsgBox("Invalid key. Record not saved")
                    valid_key = False
                Else
                    ' A typed key that passes is stored, so later saves read it from the file
                    ' instead of prompting.
                    If Not File.Exists(main_directory & "/key/key.txt") Then
                        If Not System.IO.Directory.Exists(main_directory & "/key") Then
                            System.IO.Directory.CreateDirectory(main_directory & "/key")
                        End If
                        Dim fs9 As FileStream = New FileStream(main_directory & "/key/key.txt", FileMode.OpenOrCreate, FileAccess.Write)
                        Dim sw9 As StreamWriter = New StreamWriter(fs9)
                        sw9.WriteLine(key_string)
                        sw9.Close()
                        fs9.Close()
                    End If
                    valid_key = True
                End If
            Else
                MsgBox("Invalid key. Record not saved")
                valid_key = False

            End If
        End If


    End Sub


#Region " MainMenu "
    ''' <summary>
    ''' Routes every menu click by the clicked item's caption; sender is late-bound, so any object
    ''' with a matching Text would take the same branch.
    ''' </summary>
    Public Sub MenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Captions carry the & mnemonic marker, so each Case string includes it at the same
        ' position as in Form1_Load.
        Select Case sender.Text
            Case "&Print Current Record"
                ' print.txt is written in the working directory by Clickhandler when a record is
                ' loaded. This only shows the last loaded record, not what is currently typed in
                ' the boxes, and nothing before a record is loaded.
                If File.Exists("print.txt") Then Process.Start("print.txt")
            Case "Print All &Data"
                Printalldata(sender, e)
            Case "&Export All Data"
                Exportalldata(sender, e)
            Case "E&xit"
                Me.Close()
            Case "&DeskTop Health Records"
                ' The four promotional items each open a web page through the shell with the
                ' default browser.
                Process.Start("http://www.evrano.example/dhr/?id=exp")
            Case "&IntelliCustomResumes"
                Process.Start("http://www.resumes.example?id=exp")
            Case "&Home Maintenance Records"
                Process.Start("http://www.evrano.example/hmr/?id=exp")
            Case "&Full List of over 50 applications"
                Process.Start("http://www.evrano.example/downloads.aspx?id=exp")
        End Select

    End Sub
#End Region

    ''' <summary>
    ''' Opens the site shown in the link label in the default browser.
    ''' </summary>
    Private Sub Linkl_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Process.Start("http://www.evrano.example")
    End Sub


    ''' <summary>
    ''' Saves the twelve boxes as one XML record. The order matters: check_key runs first, then the
    ''' required-field check, then the overwrite prompt, and only then the write and list refresh.
    ''' </summary>
    Private Sub ButtonSubmit_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' check_key can show a message box or an input box itself, before any field is checked.
        check_key()
        If valid_key Then
            ' The three required fields form the file name, so an empty one would give a name with
            ' missing parts.
            If TextBox4.Text = "" Or TextBox5.Text = "" Or TextBox6.Text = "" Then
                LabelErr.Text = "Please fill the required fields marked with a red *"
            Else
                LabelErr.Text = ""
                Dim action_flag As Integer = 1
                Dim main_directory As String = "C:/" & LabelApp.Text

                If Not System.IO.Directory.Exists(main_directory) Then
                    System.IO.Directory.CreateDirectory(main_directory)
                End If

                ' Each character that is not an ASCII letter or digit becomes a space. For "Ann",
                ' "Hey, Jude", "1" the path ends in "Ann Hey  Jude 1.xml" (the comma turns into a
                ' second space), and "Hey-Jude" and "Hey Jude" give the same name, so they
                ' overwrite each other.
                Dim reg_match As New Regex("[^A-Za-z0-9]")
                Dim record_filename As String = main_directory & "/" & reg_match.Replace(TextBox4.Text, " ") & " " & reg_match.Replace(TextBox5.Text, " ") & " " & reg_match.Replace(TextBox6.Text, " ") & ".xml"
                ' Cancel, which is also the default button, leaves action_flag at 0 and so skips
                ' both the write and the list refresh.
                If File.Exists(record_filename) Then

                    If (MessageBox.Show("Data Record already exists, Overwrite?", "File Exists", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Cancel) Then
                        action_flag = 0
                    End If
                End If

                If action_flag = 1 Then
                    ' Creating the writer replaces any existing file of that name, which is why
                    ' the overwrite prompt must come first.
                    Dim writerDoc As XmlTextWriter = New XmlTextWriter(record_filename, Nothing)
                    With writerDoc
                        .Formatting = Formatting.Indented
                        .WriteStartDocument()
                        ' Element names come from the labels with spaces replaced by underscores,
                        ' e.g. "My Name" becomes My_Name, under root Music_Listening_Tracker;
                        ' Clickhandler, Printalldata and Exportalldata look fields up by the same
                        ' rule.
                        .WriteStartElement(Replace(LabelApp.Text, " ", "_"))

                        ' Fields are written in the same order as the form, each as one element
                        ' holding the raw box text, so multiline text keeps its line breaks in the
                        ' file.
                        .WriteStartElement(Replace(Label4.Text, " ", "_"))
                        .WriteString(TextBox4.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label5.Text, " ", "_"))
                        .WriteString(TextBox5.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label6.Text, " ", "_"))
                        .WriteString(TextBox6.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label7.Text, " ", "_"))
                        .WriteString(TextBox7.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label8.Text, " ", "_"))
                        .WriteString(TextBox8.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label9.Text, " ", "_"))
                        .WriteString(TextBox9.Text)
                        .WriteEndElement()
                        .WriteStartElement(Replace(Label10.Text, " ", "_"))
                        .WriteString(TextBox10.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label11.Text, " ", "_"))
                        .WriteString(TextBox11.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label12.Text, " ", "_"))
                        .WriteString(TextBox12.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label13.Text, " ", "_"))
                        .WriteString(TextBox13.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label14.Text, " ", "_"))
                        .WriteString(TextBox14.Text)
                        .WriteEndElement()

                        .WriteStartElement(Replace(Label15.Text, " ", "_"))
                        .WriteString(TextBox15.Text)
                        .WriteEndElement()
                        .WriteEndElement()
                        .WriteEndDocument()
                        ' Close flushes and releases the file before ListFiles reads the folder
                        ' again.
                        .Close()
                    End With
                    writerDoc = Nothing
                    ' The list is rebuilt so a new record shows up at once as a button.
                    ListFiles(sender, e)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the error line and all twelve boxes; no file is touched, and print.txt still holds
    ''' the last loaded record.
    ''' </summary>
    Private Sub ButtonReset_Click(ByVal sender As Object, ByVal e As EventArgs)
        LabelErr.Text = ""
        TextBox4.Text = ""
        TextBox5.Text = ""
        TextBox6.Text = ""
        TextBox7.Text = ""
        TextBox8.Text = ""
        TextBox9.Text = ""
        TextBox10.Text = ""
        TextBox11.Text = ""
        TextBox12.Text = ""
        TextBox13.Text = ""
        TextBox14.Text = ""
        TextBox15.Text = ""
    End Sub


    ''' <summary>
    ''' Deletes the record whose file name the three required boxes currently form, using the same
    ''' name rule as ButtonSubmit_Click.
    ''' </summary>
    Private Sub ButtonDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LabelErr.Text = ""
        Dim action_flag As Integer = 1
        Dim main_directory As String = "C:/" & LabelApp.Text
        Dim reg_match As New Regex("[^A-Za-z0-9]")
        ' Because the name comes from the boxes, editing any of the three fields after loading a
        ' record targets a different file.
        Dim record_filename As String = main_directory & "/" & reg_match.Replace(TextBox4.Text, " ") & " " & reg_match.Replace(TextBox5.Text, " ") & " " & reg_match.Replace(TextBox6.Text, " ") & ".xml"
        ' The confirmation shows only for an existing file; Cancel is the default button.
        If File.Exists(record_filename) Then
            If (MessageBox.Show("Please Confirm Delete", "Confirm Delete", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Cancel) Then
                action_flag = 0
            End If
        End If
        ' With no matching file the flag stays 1; File.Delete does nothing for a path that does
        ' not exist, and the list is still refreshed.
        If action_flag = 1 Then
            File.Delete(record_filename)
            ListFiles(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' An attachment is a copy stored beside the records. Its name is the record base name, a
    ''' space, then the original file name, for example "Ann Song Album photo.jpg" (an .xml file
    ''' gets ".txt" added). It has no link beyond that shared prefix.
    ''' </summary>
    Private Sub ButtonAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LabelErr.Text = ""
        ' The record base name needs all three required fields, as in ButtonSubmit_Click.
        If TextBox4.Text = "" Or TextBox5.Text = "" Or TextBox6.Text = "" Then
            LabelErr.Text = "Please fill the required fields marked with a red *"
        Else
            Dim action_flag As Integer = 1
            Dim main_directory As String = "C:/" & LabelApp.Text

            Dim reg_match As New Regex("[^A-Za-z0-9]")
            ' Same base name as the record file but without ".xml", so the attachment name starts
            ' with the record name.
            Dim record_filename As String = main_directory & "/" & reg_match.Replace(TextBox4.Text, " ") & " " & reg_match.Replace(TextBox5.Text, " ") & " " & reg_match.Replace(TextBox6.Text, " ")
            Dim file_dialog As New OpenFileDialog
            ' Cancelling the dialog copies nothing and leaves the list as it is.
            If file_dialog.ShowDialog = DialogResult.OK Then
                ' Keeps only the part after the last directory separator, the file name without its folder.
                record_filename = record_filename & " " & file_dialog.FileName.Substring(file_dialog.FileName.LastIndexOf(Path.DirectorySeparatorChar) + 1)
                ' An attached .xml file gets ".txt" added, so that it is not taken for a record.
                If record_filename.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then record_filename = record_filename & ".txt"
                ' Attaching the same file again to this record replaces the earlier copy.
                File.Copy(file_dialog.FileName, record_filename, True)
                ListFiles(sender, e)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the default mail client with a new message whose body lists each label and value of
    ''' the current boxes; no file is read, so unsaved edits are sent too.
    ''' </summary>
    Private Sub ButtonEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mailto_uri As String = "mailto:?body=%0A%0A%0A"
        ' Any character outside this set, including %, &, ?, # and line breaks, becomes a space,
        ' so a value cannot end the body parameter or bring in its own escape sequences.
        Dim reg_match As New Regex("[^A-Za-z0-9.,!$@*();:'<>\-_+={}]")
        ' %0A is an encoded newline; each label sits on its own line and the padding indents the
        ' value on the next one.
        mailto_uri = mailto_uri & Label4.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox4.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label5.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox5.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label6.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox6.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label7.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox7.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label8.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox8.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label9.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox9.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label10.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox10.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label11.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox11.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label12.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox12.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label13.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox13.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label14.Text & ":%0A                                             "
        ' Lyrics and comments lose their line breaks here, since the filter turns them into
        ' spaces.
        mailto_uri = mailto_uri & reg_match.Replace(TextBox14.Text, " ") & "%0A"
        mailto_uri = mailto_uri & Label15.Text & ":%0A                                             "
        mailto_uri = mailto_uri & reg_match.Replace(TextBox15.Text, " ") & "%0A"
        ' The shell hands the mailto URI to the registered mail handler.
        Process.Start(mailto_uri)
    End Sub


    ''' <summary>
    ''' Rebuilds the right-hand panel with one button per file in the storage folder; record files
    ''' and attachments share the panel and differ only by color.
    ''' </summary>
    Private Sub ListFiles(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim main_directory As String = "C:/" & LabelApp.Text
        If System.IO.Directory.Exists(main_directory) Then
            ' Old buttons are removed first, so calling this after each save, delete or attach
            ' does not add duplicates.
            panel1.Controls.Clear()
            Dim di As New IO.DirectoryInfo(main_directory)
            ' Only files directly in the folder are listed, so key/key.txt never appears.
            Dim aryFi As IO.FileInfo() = di.GetFiles("*.*")
            Dim fi As IO.FileInfo
            ' clsCompareFileInfo sets the listing order.
            Array.Sort(aryFi, New clsCompareFileInfo)
            For Each fi In aryFi
                Dim file_btn As New Button
                file_btn.Size = New Size(325, 20)
                file_btn.AutoSize = True
                file_btn.TextAlign = ContentAlignment.MiddleLeft
                file_btn.Text = fi.Name
                AddHandler file_btn.Click, New EventHandler(AddressOf Clickhandler)
                ' The text after the first dot decides the type; record names have no dots because
                ' the name rule turns them into spaces, so "Ann Hey  Jude 1.xml" gives "xml",
                ' while an attached "notes.xml" saved as "... notes.xml.txt" gives "xml.txt" and
                ' turns cyan.
                If fi.Name.Substring(fi.Name.IndexOf(".") + 1) <> "xml" Then
                    file_btn.BackColor = Color.Cyan
                End If
                panel1.Controls.Add(file_btn)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Handles a click on a listed file. Attachments can be opened or deleted; a record is loaded
    ''' into the twelve boxes and written to print.txt for the Print Current Record menu item.
    ''' </summary>
    Private Sub Clickhandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim main_directory As String = "C:/" & LabelApp.Text
        Dim file_btn As Control = DirectCast(sender, Control)
        ' The button text is the bare file name, so the full path is rebuilt from the storage
        ' folder.
        Dim record_filename As String = main_directory & "/" & file_btn.Text
        ' Uses the same first-dot test as ListFiles, so cyan buttons take this branch.
        If file_btn.Text.Substring(file_btn.Text.IndexOf(".") + 1) <> "xml" Then
            ' OK, the default, opens the file with the application Windows associates with its
            ' type.
            If (MessageBox.Show("Open file in associated application for the type of file", "Open file", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.OK) Then
                Process.Start(record_filename)
            Else
                ' Delete is offered only after the open prompt is cancelled, and its default is
                ' No.
                If (MessageBox.Show("Delete attached file", "Delete file", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                    File.Delete(record_filename)
                    ListFiles(sender, e)
                End If
            End If
        Else
            ' Resolution of external resources is turned off, so loading a record does not fetch
            ' referenced DTDs or entities.
            Dim LoadXmlDoc As XmlDocument = New XmlDocument
            LoadXmlDoc.XmlResolver = Nothing
            LoadXmlDoc.Load(record_filename)
            ' print.txt is opened in the process working directory and replaced on each record
            ' load.
            Dim sw As New StreamWriter("print.txt")
            sw.Write(LabelApp.Text)
            sw.WriteLine()
            sw.WriteLine()
            ' Each field is read from the first element with the label-derived name; a record must
            ' contain all twelve elements, because Item(0) of an empty list is Nothing.
            TextBox4.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label4.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label4.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label4.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox5.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label5.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label5.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label5.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox6.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label6.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label6.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label6.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox7.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label7.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label7.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label7.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox8.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label8.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label8.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label8.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox9.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label9.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label9.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label9.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox10.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label10.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label10.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label10.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox11.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label11.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label11.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label11.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox12.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label12.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label12.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label12.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox13.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label13.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label13.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label13.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox14.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label14.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label14.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label14.Text, " ", "_")).Item(0).InnerText.ToString)
            TextBox15.Text = LoadXmlDoc.GetElementsByTagName(Replace(Label15.Text, " ", "_")).Item(0).InnerText.ToString
            sw.Write(Label15.Text)
            sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label15.Text, " ", "_")).Item(0).InnerText.ToString)
            ' Closing flushes the text, so the Print Current Record item sees the whole record.
            sw.Close()

        End If

    End Sub


    ''' <summary>
    ''' Writes every record to printall.txt in the working directory as label and value lines, then
    ''' opens that file with its associated application.
    ''' </summary>
    Private Sub Printalldata(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim main_directory As String = "C:/" & LabelApp.Text
        ' The writer is created, and the file emptied, before the folder check.
        Dim sw As New StreamWriter("printall.txt")
        If System.IO.Directory.Exists(main_directory) Then
            Dim di As New IO.DirectoryInfo(main_directory)
            ' Only .xml records are printed; attachments are skipped.
            Dim aryFi As IO.FileInfo() = di.GetFiles("*.xml")

            Dim fi As IO.FileInfo
            sw.Write(LabelApp.Text)
            sw.WriteLine()
            sw.WriteLine()
            ' Each record needs all twelve elements, as in Clickhandler.
            For Each fi In aryFi
                Dim LoadXmlDoc As XmlDocument = New XmlDocument
                LoadXmlDoc.XmlResolver = Nothing
                LoadXmlDoc.Load(fi.FullName)
                sw.Write(Label4.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label4.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label5.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label5.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label6.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label6.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label7.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label7.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label8.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label8.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label9.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label9.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label10.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label10.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label11.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label11.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label12.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label12.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label13.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label13.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label14.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label14.Text, " ", "_")).Item(0).InnerText.ToString)
                sw.Write(Label15.Text)
                sw.WriteLine(": " + LoadXmlDoc.GetElementsByTagName(Replace(Label15.Text, " ", "_")).Item(0).InnerText.ToString)
                ' Three blank lines set each record apart from the next.
                sw.WriteLine()
                sw.WriteLine()
                sw.WriteLine()

            Next
            sw.Close()
        End If
        ' The shell opens the text file with the default program for .txt files.
        Process.Start("printall.txt")
    End Sub

    ''' <summary>
    ''' Writes all records to exportall.html in the working directory as one HTML table, one row per
    ''' record, then opens it in the default browser.
    ''' </summary>
    Private Sub Exportalldata(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim main_directory As String = "C:/" & LabelApp.Text
        ' rnum works only as a first-record flag: it starts at 1 and becomes 2 after the page
        ' start and header row are written.
        Dim rnum As Integer = 1
        Dim sw As New StreamWriter("exportall.html")
        If System.IO.Directory.Exists(main_directory) Then
            Dim di As New IO.DirectoryInfo(main_directory)
            Dim aryFi As IO.FileInfo() = di.GetFiles("*.xml")

            Dim fi As IO.FileInfo
            For Each fi In aryFi
                Dim LoadXmlDoc As XmlDocument = New XmlDocument
                LoadXmlDoc.XmlResolver = Nothing
                LoadXmlDoc.Load(fi.FullName)
                ' The page start and header are written inside the loop, so a folder with no
                ' records gives a file holding only the closing tags.
                If rnum = 1 Then
                    sw.Write("<html><head><title>" & LabelApp.Text & "</title></head><body><table border=1>")
                    sw.Write(LabelApp.Text)
                    sw.WriteLine()
                    sw.Write("<tr>")
                    sw.Write("<th>" & Label4.Text & "</th>")
                    sw.Write("<th>" & Label5.Text & "</th>")
                    sw.Write("<th>" & Label6.Text & "</th>")
                    sw.Write("<th>" & Label7.Text & "</th>")
                    sw.Write("<th>" & Label8.Text & "</th>")
                    sw.Write("<th>" & Label9.Text & "</th>")
                    sw.Write("<th>" & Label10.Text & "</th>")
                    sw.Write("<th>" & Label11.Text & "</th>")
                    sw.Write("<th>" & Label12.Text & "</th>")
                    sw.Write("<th>" & Label13.Text & "</th>")
                    sw.Write("<th>" & Label14.Text & "</th>")
                    sw.Write("<th>" & Label15.Text & "</th>")
                    sw.Write("</tr>")
                    rnum = rnum + 1
                End If
                ' Values are HTML-encoded, so characters such as < and & in a field show as text
                ' and do not become markup.
                sw.Write("<tr>")
                ' The trailing &nbsp; keeps cells for empty fields from collapsing, so their
                ' borders still draw.
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label4.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label5.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label6.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label7.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label8.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label9.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label10.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label11.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label12.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label13.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label14.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.WriteLine("<td>" + System.Net.WebUtility.HtmlEncode(LoadXmlDoc.GetElementsByTagName(Replace(Label15.Text, " ", "_")).Item(0).InnerText.ToString) + "&nbsp;</td>")
                sw.Write("</tr>")
            Next
            ' The closing tags are written even when no record was found.
            sw.Write("</table></body></html>")
            sw.Close()
        End If
        ' The shell opens the HTML file with the default browser.
        Process.Start("exportall.html")
    End Sub

End Class
