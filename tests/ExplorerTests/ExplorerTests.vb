' The Explorer program's jobs, each run through its handlers in a fresh set of windows and a
' temporary working folder.
Public Class ExplorerTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor runs before every test and
    ''' gives each its own set of windows and objects in a new working folder.
    ''' </summary>
    Public Sub New()
        ' The one browser stays: under Mono, once a browser is disposed, the next modal dialog fails.
        EXPLORER0EXPLORER0.Controls.Remove(EXPLORER0Web_browser10)
        ' Each shared property of CodeAlg gets a new instance of its declared type, and the old
        ' value is disposed. PoleznieObj is skipped because its only constructor takes a name,
        ' which CreateInstance with no arguments cannot supply.
        For Each field In GetType(CodeAlg).GetProperties()
            Dim old = field.GetValue(Nothing)
            If TypeOf old Is PoleznieObj OrElse TypeOf old Is runW Then Continue For
            field.SetValue(Nothing, Activator.CreateInstance(field.PropertyType))
            old.Dispose()
        Next
        ' The project object lives in a module and outlives each test, so a closing flag left set
        ' by an earlier test would otherwise carry over.
        proj.isCLOSING = False
        ' Put resolves paths against the working folder, so this random temporary folder keeps
        ' each test's files apart and starts it empty.
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        ' Otkryt reads the view again so the new objects are placed in the new windows, get their
        ' bounds and properties, are registered under their unique names and see Created.
        Zapusk.Otkryt()
        ' A control's Visible reads False while its window is hidden, so the main window is shown
        ' before tests check its controls' Visible.
        EXPLORER0EXPLORER0.Show()
    End Sub

    ''' <summary>
    ''' GetFullPath comes first because GetDirectoryName("notes.txt") gives an empty string, which
    ''' CreateDirectory rejects. With the full path it gives the working folder instead.
    ''' </summary>
    Private Shared Sub Write(ByVal path As String, ByVal text As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)))
        IO.File.WriteAllText(path, text)
    End Sub

    ''' <summary>
    ''' Setting CurrentCell makes row 0 the CurrentRow, so the table's Selectedrows reads 0 instead
    ''' of -1.
    ''' </summary>
    Private Shared Sub SelectFirstRow(ByVal table As runTl)
        table.CurrentCell = table.Rows(0).Cells(0)
    End Sub

    <Fact>
    Public Sub TheStartRegistersTheWindowsAndCreatedSetsTheIconsThatAreThere()
        IO.Directory.CreateDirectory("Explorerpedia/Icons")
        Using icon = IO.File.Create("Explorerpedia/Icons/store.ico")
            ' A real icon is saved so that Drawing.Icon can read the stream when a window's Icon
            ' is set.
            Drawing.SystemIcons.Application.Save(icon)
        End Using
        ' A second start replaces each name's entry through the dictionary indexer, and Created
        ' now runs with the icon file present.
        Zapusk.Otkryt()
        Assert.Same(EXPLORER0Web_browser10, RunProj.GetObjFromUniqName("EXPLORER.Web browser1"))
        ' The name maps to a field: spaces become "_", the dot becomes "0" and a "0" is appended,
        ' giving _Useful_objects0_Files_and_paths0.
        Assert.Same(_Useful_objects0_Files_and_paths0, RunProj.GetObjFromUniqName("_Useful objects._Files and paths"))
        ' A control's parent is the window named by the part of its unique name before the dot, so
        ' "STORE.Table1" goes into "STORE.STORE".
        Assert.Same(STORE0STORE0, STORE0Table10.Parent)
        Assert.True(STORE0STORE0.Visible)
        Assert.False(INVENTORY0INVENTORY0.Visible)
        Assert.Equal("Explorerpedia\Icons\store.ico", STORE0STORE0.Icon)
        Assert.Equal("Nothing", EXPLORER0EXPLORER0.Icon)
    End Sub

    <Fact>
    Public Sub LogInSetsTheUserOnlyForTheRightPasswordAndAFileName()
        Write("Explorerpedia/Accounts/@bob.jpg+/password.ini", "pw")
        EXPLORER0Text10.Text = "bob"
        EXPLORER0Text30.Text = "bad"
        ' Answer returns the texts of the message boxes it closed, and xUnit compares the array
        ' and the list item by item.
        Assert.Equal({"Access denied"}, Messages.Answer(AddressOf EXPLORER0Button20.PerformClick))
        EXPLORER0Text10.Text = "b/ob"
        Assert.Equal({"Access denied"}, Messages.Answer(AddressOf EXPLORER0Button20.PerformClick))
        Assert.Equal("", EXPLORER0USER0.Value)
        EXPLORER0Text10.Text = "bob"
        ' The file holds "pw", yet "PW" logs in, so the password check ignores case.
        EXPLORER0Text30.Text = "PW"
        Assert.Empty(Messages.Answer(AddressOf EXPLORER0Button20.PerformClick))
        Assert.Equal("bob", EXPLORER0USER0.Value)
    End Sub

    <Fact>
    Public Sub AnAccountLoadsItsStatsAndInventoryAndAMissingOneIsNotFound()
        ' Each stat file holds its own name, so the assertion shows which file filled which value.
        For Each stat In {"health", "energy", "size", "money"}
            Write("Explorerpedia/Accounts/@bob.jpg+/" & stat & ".ini", stat)
        Next
        Write("Explorerpedia/Accounts/@bob.jpg+/inventory.tab", "Sword" & vbTab & "30" & vbTab & "sharp")
        ' Setting the user value alone, with no click, loads the account through its ChangedValue.
        EXPLORER0USER0.Value = "bob"
        Assert.StartsWith("@bob - ", EXPLORER0EXPLORER0.Text)
        Assert.Equal({"health", "energy", "size", "money"}, {EXPLORER0HEALTH0.Value, EXPLORER0ENERGY0.Value, EXPLORER0SIZE0.Value, EXPLORER0MONEY0.Value})
        Assert.Equal("sharp", INVENTORY0Table10.Itemvalue(0, 2))
        ' A lambda is used because a property assignment cannot be passed with AddressOf.
        Assert.Equal({"Account not found"}, Messages.Answer(Sub() EXPLORER0USER0.Value = "ann"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheAccountThatLoadingReadsBack()
        EXPLORER0Text10.Text = "ann"
        Assert.Equal({"Account not found"}, Messages.Answer(AddressOf EXPLORER0Button20.PerformClick))
        EXPLORER0HEALTH0.Value = "90"
        EXPLORER0ENERGY0.Value = "80"
        EXPLORER0SIZE0.Value = "3"
        ' Money is set as a Double but is checked as the text "12.5" after reloading.
        EXPLORER0MONEY0.Value = 12.5
        INVENTORY0Table10.Rowsadd("Sword", "30", "sharp")
        INVENTORY0Table10.Rowsadd("Gem", "5", "")
        EXPLORER0Button40.PerformClick()
        ' The values are cleared before reloading, so the assertions pass only if the load fills
        ' them again.
        EXPLORER0MONEY0.Value = ""
        INVENTORY0Table10.Rows.Clear()
        EXPLORER0USER0.Value = "ann"
        Assert.Equal({"90", "80", "3", "12.5"}, {EXPLORER0HEALTH0.Value, EXPLORER0ENERGY0.Value, EXPLORER0SIZE0.Value, EXPLORER0MONEY0.Value})
        Assert.Equal(2, INVENTORY0Table10.Rows.Count)
        Assert.Equal("Gem", INVENTORY0Table10.Itemvalue(1, 0))
    End Sub

    <Fact>
    Public Sub BrowseAndOpenShowAPictureInImage1AndAnotherFileInTheBrowser()
        ' The picture stands outside the folder the dialog opens in: Mono's dialog makes thumbnails
        ' of the pictures it lists on a thread of its own, and an answer given before that thread
        ' ends can deadlock it.
        IO.Directory.CreateDirectory("pictures")
        Using picture As New Drawing.Bitmap(4, 4)
            picture.Save("pictures/picture.png")
        End Using
        Write("notes.txt", "notes")
        ' PerformClick blocks in the modal dialog's loop. This Windows Forms timer ticks on the
        ' same thread inside that loop and answers the dialog from there.
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub() AnswerOpenDialog(IO.Path.GetFullPath("pictures/picture.png"))
        answer.Start()
        EXPLORER0Button10.PerformClick()
        ' The timer is disposed so it cannot tick during later tests.
        answer.Dispose()
        Assert.Equal(IO.Path.GetFullPath("pictures/picture.png"), EXPLORER0Text20.Text)
        Assert.True(EXPLORER0Image10.Visible)
        Assert.False(EXPLORER0Web_browser10.Visible)
        EXPLORER0Text20.Text = "notes.txt"
        EXPLORER0Button30.PerformClick()
        Assert.False(EXPLORER0Image10.Visible)
        Assert.True(EXPLORER0Web_browser10.Visible)
    End Sub

    Private Shared Sub AnswerOpenDialog(ByVal path As String)
        ' OpenForms is copied first, because clicking Open closes the dialog and changes the
        ' collection during the loop.
        For Each form As Form In New ArrayList(Application.OpenForms)
            If Not form.GetType().Name.Contains("DialogForm") Then Continue For
            Dim controls As New List(Of Control)(form.Controls.Cast(Of Control))
            ' The list grows while it is read, so the walk covers every nested control
            ' breadth-first and stops when the index reaches the count.
            For i = 0 To Integer.MaxValue
                If i = controls.Count Then Exit For
                controls.AddRange(controls(i).Controls.Cast(Of Control))
            Next
            ' The first editable drop-down combo box takes the file name, and then the Open button
            ' is clicked.
            controls.OfType(Of ComboBox).First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown).Text = path
            controls.OfType(Of Button).First(Function(button) button.Text = "Open").PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub EditShowsTheFileAndClosingTheEditorSavesIt()
        ' Cyrillic text shows that the editor reads and writes text beyond ASCII unchanged.
        Write("note.txt", "привет")
        EXPLORER0Text20.Text = "note.txt"
        EXPLORER0Button50.PerformClick()
        Assert.True(EDIT0EDIT0.Visible)
        Assert.Equal("привет", EDIT0Text10.Text)
        EDIT0Text10.Text = "пока"
        ' Closing the editor hides it and saves its text to the file named in Text2.
        EDIT0EDIT0.Close()
        Assert.False(EDIT0EDIT0.Visible)
        Assert.Equal("пока", IO.File.ReadAllText("note.txt"))
        Write("plain.txt", "abc")
        EXPLORER0Text20.Text = "plain.txt"
        EXPLORER0Button60.PerformClick()
        Assert.True(ASCIIEDIT0ASCIIEDIT0.Visible)
        Assert.Equal("abc", ASCIIEDIT0Text10.Text)
        ASCIIEDIT0Text10.Text = "xyz"
        ASCIIEDIT0ASCIIEDIT0.Close()
        Assert.False(ASCIIEDIT0ASCIIEDIT0.Visible)
        Assert.Equal("xyz", IO.File.ReadAllText("plain.txt"))
    End Sub

    <Fact>
    Public Sub MoneyLabelsFollowBothValuesAndTheStoreKeysShowInventoryAndEncrypt()
        ' Each runM value drives matching labels in two windows. For example, 25 shows as "Your
        ' money: $25" on both STORE and INVENTORY.
        EXPLORER0MONEY0.Value = 25
        STORE0MONEY0.Value = 70
        Assert.Equal({"Your money: $25", "Your money: $25", "Store money: $70", "Store money: $70"}, {STORE0Label20.Text, INVENTORY0Label20.Text, STORE0Label10.Text, INVENTORY0Label10.Text})
        STORE0Table10.Rowsadd("Sword", "30", "sharp")
        SelectFirstRow(STORE0Table10)
        ' CallHidden calls the protected key handler directly, so no keyboard focus is needed.
        Messages.CallHidden(STORE0Table10, "OnKeyDown", New KeyEventArgs(Keys.F3))
        Assert.NotEqual("sharp", STORE0Table10.Itemvalue(0, 2))
        Messages.CallHidden(STORE0Table10, "OnKeyDown", New KeyEventArgs(Keys.F4))
        ' F4 brings back the text that F3 changed. The mixing is an XOR with the key, and applying
        ' it twice gives the original bytes.
        Assert.Equal("sharp", STORE0Table10.Itemvalue(0, 2))
        Messages.CallHidden(STORE0Table10, "OnKeyDown", New KeyEventArgs(Keys.F2))
        Assert.True(INVENTORY0INVENTORY0.Visible)
    End Sub

    <Fact>
    Public Sub SellingAndBuyingMoveTheRowAndTheMoneyUnlessFundsAreShort()
        ' The config file supplies the text placed in the third cell of a sold row, here "new".
        Write("Config/addToInventory.ini", "new")
        EXPLORER0MONEY0.Value = 0
        INVENTORY0Table10.Rowsadd("Sword", "30", "sharp")
        SelectFirstRow(INVENTORY0Table10)
        Messages.CallHidden(INVENTORY0Table10, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 0))
        ' Selling the sword for 30 moves the money from 0 to 30 and the store's from 100 to 70,
        ' and both are stored as Double.
        Assert.Equal({30.0, 70.0}, {EXPLORER0MONEY0.Value, STORE0MONEY0.Value})
        Assert.Equal(0, INVENTORY0Table10.Rows.Count)
        Assert.Equal({"Sword", "30", "new"}, STORE0Table10.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(cell) cell.Value))
        SelectFirstRow(STORE0Table10)
        Messages.CallHidden(STORE0Table10, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 0))
        Assert.Equal({0.0, 100.0}, {EXPLORER0MONEY0.Value, STORE0MONEY0.Value})
        Assert.Equal(0, STORE0Table10.Rows.Count)
        Assert.Equal("Sword", INVENTORY0Table10.Itemvalue(0, 0))
        STORE0Table10.Rowsadd("Shield", "50", "")
        SelectFirstRow(STORE0Table10)
        Assert.Equal({"Insufficient funds"}, Messages.Answer(Sub() Messages.CallHidden(STORE0Table10, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 0))))
        INVENTORY0Table10.Itemvalue(0, 1) = "500"
        SelectFirstRow(INVENTORY0Table10)
        Assert.Equal({"Store insufficient funds"}, Messages.Answer(Sub() Messages.CallHidden(INVENTORY0Table10, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, 0))))
    End Sub

    <Fact>
    Public Sub ClosingHidesAWindowUnlessForbiddenAndTheMainWindowEndsTheProgram()
        TABLE0TABLE0.Show()
        TABLE0TABLE0.ForbidClose = "Yes"
        ' With ForbidClose set to "Yes", Close leaves the window shown. With "No", it hides the
        ' window but does not dispose it.
        TABLE0TABLE0.Close()
        Assert.True(TABLE0TABLE0.Visible)
        TABLE0TABLE0.ForbidClose = "No"
        TABLE0TABLE0.Close()
        Assert.False(TABLE0TABLE0.Visible)
        Assert.False(TABLE0TABLE0.IsDisposed)
        ' Main blocks in Application.Run, so a timer closes the main window from inside it. Run
        ' then returns, and every window has been disposed.
        Dim closing As New Timer With {.Interval = 300}
        AddHandler closing.Tick, Sub()
                                     EXPLORER0EXPLORER0.Controls.Remove(EXPLORER0Web_browser10)
                                     EXPLORER0EXPLORER0.Close()
                                 End Sub
        closing.Start()
        Zapusk.Main()
        closing.Dispose()
        Assert.True(EXPLORER0EXPLORER0.IsDisposed)
        Assert.True(STORE0STORE0.IsDisposed)
    End Sub

    <Fact>
    Public Sub ATextBoxTakesOnlyTheKeysOfItsRule()
        ' With a rule of digits only, the letter is marked Handled, which rejects it, and the
        ' digit is taken. Text2 has an empty rule and takes the letter.
        EXPLORER0Text10.Allow = "0123456789"
        Dim letter As New KeyPressEventArgs("a"c), digit As New KeyPressEventArgs("5"c), free As New KeyPressEventArgs("a"c)
        Messages.CallHidden(EXPLORER0Text10, "OnKeyPress", letter)
        Messages.CallHidden(EXPLORER0Text10, "OnKeyPress", digit)
        Messages.CallHidden(EXPLORER0Text20, "OnKeyPress", free)
        Assert.Equal({True, False, False}, {letter.Handled, digit.Handled, free.Handled})
    End Sub
End Class
