''' <summary>
''' Tests SortSnap.Form1 by finding its controls by name, clicking its buttons and checking the
''' output file, the status text, the progress bar and the section grid. Each test first writes
''' snapshot files into its own temporary folder and then shows a form through Shown. StartOn and
''' Answering press a button and then answer any extra window that opens while the click is running.
''' Dispose closes the form and deletes the folder.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own random folder, and
    ''' Dispose deletes that folder recursively.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    ''' <summary>
    ''' Shown sets this field, and Dispose disposes it. It stays Nothing if a test never showed a
    ''' form.
    ''' </summary>
    Private form As SortSnap.Form1

    ' The sample of ../shared/jobs.md, as RegEdit exports it, with the FILE.sort that the rules give for it.
    Private Const Sample As String =
        "Windows Registry Editor Version 5.00" & vbLf & vbLf &
        "[HKEY_LOCAL_MACHINE\Software\Zeta]" & vbLf & """Name""=""zz""" & vbLf & """Alpha""=""aa""" & vbLf &
        "[\Windows\System32]" & vbLf &
        "2006-01-02 10:00:00      1024 bytes     zeta.dll" & vbLf &
        "2006-01-03 11:00:00      2048 bytes     Alpha.dll" & vbLf &
        "[Info]" & vbLf & "Version=2" & vbLf &
        "[HKEY_CURRENT_USER\Control Panel]" & vbLf & "@=""default""" & vbLf
    ''' <summary>
    ''' This expected output drops the editor header line and puts a blank line after each section.
    ''' Registry keys come first in alphabetical order, then the path section, then [Info]. Inside a
    ''' section the lines are sorted: "Alpha" comes before "Name", and Alpha.dll comes before
    ''' zeta.dll.
    ''' </summary>
    Private ReadOnly SampleSorted As String() = {
        "[HKEY_CURRENT_USER\Control Panel]", "@=""default""", "",
        "[HKEY_LOCAL_MACHINE\Software\Zeta]", """Alpha""=""aa""", """Name""=""zz""", "",
        "[\Windows\System32]", "2006-01-03 11:00:00      2048 bytes     Alpha.dll", "2006-01-02 10:00:00      1024 bytes     zeta.dll", "",
        "[Info]", "Version=2", ""}

    Private Function WriteSnap(name As String, text As String) As String
        Dim file = Path.Combine(dir, name)
        System.IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>
    ''' The form must be visible so that PerformClick and Focus on its controls take effect.
    ''' </summary>
    Private Sub Shown(f As SortSnap.Form1)
        form = f
        form.Show()
    End Sub

    ' Presses Start with file in the path box; returns the title of the message box it showed, which is closed, or Nothing.
    Private Function StartOn(file As String) As String
        form.Controls("TextBox1").Text = file
        Dim title As String = Nothing
        ' Excluding the form itself means the first other visible window gets its title recorded
        ' and is closed. Closing it ends that window, so the click can return.
        Answering(Function(w) w IsNot form, Sub(w)
                                                  title = w.Text
                                                  w.Close()
                                              End Sub,
                  Sub() CType(form.Controls("btn_start"), Button).PerformClick())
        ' This is Nothing when no other window became visible during the click.
        Return title
    End Function

    ' Runs act and hands each other window that fits and shows meanwhile to answer, which must close it; tells whether one showed.
    Private Function Answering(fits As Func(Of Form, Boolean), answer As Action(Of Form), act As Action) As Boolean
        Dim seen = False
        ' A Windows Forms timer only ticks while messages are being pumped. In practice this
        ' happens inside the modal loop of a window that act opens. If act returns without opening
        ' a window, no tick runs and seen stays False.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each w As Form In Application.OpenForms
                                       ' Exit For stops after answering one window. Closing a form
                                       ' changes Application.OpenForms, and the For Each loop
                                       ' cannot keep enumerating a collection that has changed.
                                       If fits(w) AndAlso w.Visible Then seen = True : answer(w) : Exit For
                                   Next
                               End Sub
            ' The timer is started before act, so it is already running when the click opens a
            ' window.
            t.Start()
            act()
        End Using
        Return seen
    End Function

    <Fact>
    Public Sub StartOpensTheWindowWithItsInstructions()
        ' The program's own start: My.MyApplication creates its main form as Sub Main has it do.
        Dim app = Activator.CreateInstance(GetType(SortSnap.Form1).Assembly.GetType("SortSnap.My.MyApplication"), True)
        ' OnCreateMainForm and MainForm are non-public instance members of the generated
        ' application class, so they are reached through reflection.
        Dim hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        app.GetType().GetMethod("OnCreateMainForm", hidden).Invoke(app, Nothing)
        Shown(app.GetType().GetProperty("MainForm", hidden).GetValue(app))

        Assert.Equal("SectionSort (RegEdit files)", form.Text)
        ' RemoveEmptyEntries drops the blank lines, so the count of 3 and the index 1 refer only
        ' to lines that contain text.
        Dim lines = form.Controls("TextBox2").Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(3, lines.Length)
        Assert.StartsWith("Open a snp file by clicking [...]", lines(1))
    End Sub

    <Fact>
    Public Sub PickFileButtonFillsThePathBoxOnOkOnly()
        Shown(New SortSnap.Form1())
        Dim snap = WriteSnap("picked.snp", Sample)
        Dim pick = Sub() CType(form.Controls("btn_SourceFile"), Button).PerformClick()
        Dim offered As New List(Of String)
        form.Controls("TextBox1").Text = "as it was"

        Assert.True(Answering(Function(w) w.Text = "Open", Sub(w)
                                          For Each c As Control In w.Controls
                                              ' The open window's combo boxes hold the file-type
                                              ' filter and the file-name pattern. Their texts are
                                              ' collected here to check what the window offers.
                                              If TypeOf c Is ComboBox Then offered.Add(c.Text)
                                              If c.Text = "Cancel" Then CType(c, Button).PerformClick()
                                          Next
                                      End Sub, pick))
        ' After Cancel, the path box must still hold its earlier text.
        Assert.Equal("as it was", form.Controls("TextBox1").Text)
        Assert.Contains("Snap files (*.snp)", offered)
        Assert.Contains("*.snp", offered)

        Assert.True(Answering(Function(w) w.Text = "Open", Sub(w)
                                          For Each c As Control In w.Controls
                                              ' The path is typed over the "*.snp" pattern. Open
                                              ' is pressed in a separate loop below, so the name
                                              ' is in place before the button is clicked.
                                              If TypeOf c Is ComboBox AndAlso c.Text = "*.snp" Then c.Text = snap
                                          Next
                                          For Each c As Control In w.Controls
                                              If c.Text = "Open" Then CType(c, Button).PerformClick()
                                          Next
                                      End Sub, pick))
        Assert.Equal(snap, form.Controls("TextBox1").Text)
    End Sub

    <Fact>
    Public Sub StartWritesTheSortedFileAndListsTheSections()
        Shown(New SortSnap.Form1())
        Dim snap = WriteSnap("reg.snp", Sample)
        ' A stale .sort file is created first. Comparing every line afterwards shows the run
        ' replaces the file instead of appending to it.
        System.IO.File.WriteAllText(snap & ".sort", "an old run")

        Assert.Null(StartOn(snap))

        Assert.Equal(SampleSorted, System.IO.File.ReadAllLines(snap & ".sort"))
        ' TrimEnd removes the trailing line break. The message names the fourth and last section
        ' read, which is numbered 3 because counting starts at 0.
        Assert.Equal("Found section 3 called [HKEY_CURRENT_USER\Control Panel]", form.Controls("TextBox2").Text.TrimEnd())
        Dim bar = CType(form.Controls("ProgressBar1"), ProgressBar)
        Assert.Equal(100, bar.Value)
        Assert.Equal(Color.Green, bar.ForeColor)
        Assert.True(form.Controls("btn_start").Enabled AndAlso form.Controls("btn_SourceFile").Enabled AndAlso form.Controls("DataGrid1").Visible)
        Dim sections = CType(CType(form.Controls("DataGrid1"), DataGrid).DataSource, DataSet).Tables("Sections")
        ' The table has one row per section. Row 0 is the first section in the input, and its
        ' child rows are already in sorted order.
        Assert.Equal(4, sections.Rows.Count)
        Assert.Equal({"""Alpha""=""aa""", """Name""=""zz"""},
                     sections.Rows(0).GetChildRows("parent2Child").Select(Function(r) r("text").ToString()))
    End Sub

    <Fact>
    Public Sub SecondStartOnAnotherFileStartsAfresh()
        Shown(New SortSnap.Form1())
        ' The first run's result is left in place, so this test checks that none of it leaks into
        ' the second file's output.
        StartOn(WriteSnap("first.snp", Sample))
        ' PadRight(40) places each file name at column 40. A blank line is also placed inside the
        ' [\Temp] section.
        Dim snap = WriteSnap("second.snp",
            "[\Temp]" & vbLf &
            "2006-01-01 00:00:00".PadRight(40) & "B.tmp" & vbLf &
            "2006-01-02 00:00:00".PadRight(40) & "a.tmp" & vbLf & vbLf &
            "2006-01-03 00:00:00".PadRight(40) & "c.tmp" & vbLf &
            "[Alpha]" & vbLf & "x=1" & vbLf &
            "[HKEY_USERS\.DEFAULT]" & vbLf & """v""=""1""" & vbLf)

        Assert.Null(StartOn(snap))

        ' The blank line is gone. File names are ordered a, B, c regardless of case and regardless
        ' of their timestamps. [Alpha] still comes last, after the registry key and the path
        ' section.
        Assert.Equal({"[HKEY_USERS\.DEFAULT]", """v""=""1""", "",
                      "[\Temp]",
                      "2006-01-02 00:00:00".PadRight(40) & "a.tmp",
                      "2006-01-01 00:00:00".PadRight(40) & "B.tmp",
                      "2006-01-03 00:00:00".PadRight(40) & "c.tmp", "",
                      "[Alpha]", "x=1", ""}, System.IO.File.ReadAllLines(snap & ".sort"))
    End Sub

    <Fact>
    Public Sub MistakesAreReportedAndTheButtonsComeBack()
        Shown(New SortSnap.Form1())
        Dim before = form.Controls("TextBox2").Text

        ' An empty path shows no window and leaves the text unchanged.
        Assert.Null(StartOn(""))
        Assert.Equal(before, form.Controls("TextBox2").Text)

        Assert.Equal("Error", StartOn(Path.Combine(dir, "missing.snp")))
        Assert.True(form.Controls("btn_start").Enabled AndAlso form.Controls("btn_SourceFile").Enabled)

        ' "short entry" ends before column 40 where the file name should start. This makes the
        ' read fail with its own titled window instead of the generic "Error".
        Dim snap = WriteSnap("short.snp", "[\Temp]" & vbLf & "short entry" & vbLf & "2006-01-01 00:00:00".PadRight(40) & "a.tmp" & vbLf)
        Assert.Equal("The file could not be read:", StartOn(snap))
        Assert.True(form.Controls("btn_start").Enabled AndAlso form.Controls("btn_SourceFile").Enabled)
    End Sub

    <Fact>
    Public Sub LeavingTheGridBeforeTheFirstRunKeepsTheFormUp()
        Shown(New SortSnap.Form1())
        ' The grid has no data yet. Moving focus away from it must leave the form working, with
        ' the text box as the active control.
        form.Controls("DataGrid1").Focus()

        form.Controls("TextBox1").Focus()

        Assert.Same(form.Controls("TextBox1"), form.ActiveControl)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before the folder is deleted.
        If form IsNot Nothing Then form.Dispose()
        Directory.Delete(dir, True)
    End Sub
End Class
