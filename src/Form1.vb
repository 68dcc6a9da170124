' Reads a text dump chosen by the user, groups each non-blank line under the most recent line
' starting with "[", sorts each group and writes the result to the input path with ".sort"
' appended. The start button rebuilds the tables with createTables, binds the grid, then calls
' ReadSnap. ReadSnap streams the file, buffering content lines in an ArrayList until the next
' header makes dumpList store them. Sections and content rows are linked through the shared
' counter currentSectionID. Finally dumpDS writes the stored sections, the ones containing "[HKEY"
' first.
Imports System.IO

Public Class Form1
    Dim tbl_sections As DataTable
    Dim tbl_content As DataTable
    Dim ds As DataSet
    ''' <summary>
    ''' Counts section headers read so far; reset to 0 at each read and incremented after each
    ''' header row is added.
    ''' </summary>
    Dim currentSectionID As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.DataGrid1.DataSource = Me.DataSet1

    End Sub

    ''' <summary>
    ''' Header line whose content is currently buffered; dumpList checks it to choose the sort
    ''' order.
    ''' </summary>
    Private actSection As String

    Private Sub btn_SourceFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SourceFile.Click
        Me.OpenFileDialog1.Filter = "Snap files (*.snp)|*.snp|All files (*.*)|*.*"
        Me.OpenFileDialog1.FilterIndex = 1
        Me.OpenFileDialog1.RestoreDirectory = True
        Me.OpenFileDialog1.FileName = "*.snp"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.TextBox1.Text = OpenFileDialog1.FileName
        End If

    End Sub

    Private Sub btn_start_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_start.Click
        ' An empty path only beeps; otherwise the controls are restored after the work whether it
        ' succeeded or not.
        If Me.TextBox1.Text <> "" Then
            Try
                Me.Cursor = Cursors.WaitCursor
                Me.btn_start.Enabled = False
                Me.btn_SourceFile.Enabled = False
                Me.DataGrid1.Visible = False
                createTables()
                BindToDataGrid()
                ReadSnap(Me.TextBox1.Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error")
            End Try
            Me.Cursor = Cursors.Default
            Me.btn_start.Enabled = True
            Me.btn_SourceFile.Enabled = True
            Me.DataGrid1.Visible = True
        Else
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Sections whose header starts with "[\" are sorted case-insensitively from character 40 on,
    ''' others by the default sort. Each line then becomes a content row of the current section, and
    ''' the list is cleared so the next section starts empty.
    ''' </summary>
    Private Sub dumpList(ByRef al As ArrayList, ByRef sw As StreamWriter)
        Dim myobj As Object
        If al.Count = 0 Then Return

        If Me.actSection.StartsWith("[\") Then
            al.Sort(New myComparerClass())
        Else
            al.Sort()
        End If
        For Each myobj In al
            Me.dataAddContents(myobj.ToString())
        Next
        al.Clear()
    End Sub

    Private Sub updateProgress(ByRef p As ProgressBar, ByRef f As StreamReader)
        Dim val As Double
        ' Percentage of the underlying stream consumed, e.g. length 2000 and position 500 give 1 /
        ' 20 * 500 = 25. The position can run ahead of the lines read, because StreamReader reads
        ' in buffered blocks.
        val = 1 / (f.BaseStream.Length / 100) * f.BaseStream.Position
        p.Value = Int(val)
    End Sub
    Private Sub ReadSnap(ByVal filename As String)
        Dim fi As New FileInfo(filename)
        Dim orgsize As Long = fi.Length
        Dim isSnap As Boolean
        Dim s As String
        Dim ar As New ArrayList
        isSnap = False


        Dim f As New System.IO.StreamReader(filename)
        Dim sw As StreamWriter
        ' Any earlier .sort file is deleted first; if deleting or creating fails, the reader is
        ' closed and the error goes on to btn_start_Click's message box.
        Try
            If File.Exists(filename & ".sort") Then
                File.Delete(filename & ".sort")
            End If
            sw = New StreamWriter(filename & ".sort")
        Catch
            f.Close()
            Throw
        End Try


        currentSectionID = 0
        Me.actSection = "[empty]"
        ProgressBar1.Maximum = 100
        ProgressBar1.ForeColor = Color.DarkBlue
        Try
            s = f.ReadLine()
            Do Until s Is Nothing
                ' Blank lines are dropped and never reach the output.
                If s <> "" Then
                    updateProgress(ProgressBar1, f)
                    If Not s.StartsWith("[") Then 'this is the enqueued content of section
                        ar.Add(s)            'so add it to the section-arraylist
                    Else            'if it is a new section ...
                        ' The previous section's lines are stored before the new header row is
                        ' added, while currentSectionID still gives them their own section's id.
                        dumpList(ar, sw) 'dump the last lists-contents
                        Me.actSection = s            'save the name of the actual section
                        dataAddSection(s)
                        currentSectionID = currentSectionID + 1
                    End If
                End If
                s = f.ReadLine()
            Loop
            ' The last section has no following header, so its buffer is flushed here.
            dumpList(ar, sw)
            dumpDS(sw)
            f.Close()
            sw.Close()
            ProgressBar1.ForeColor = Color.Green
        Catch ex As Exception
            MessageBox.Show(ex.Message, "The file could not be read:")
        End Try
        f.Close()
        sw.Close()
    End Sub
    Private Sub createTables()
        'ds --> tbl_sections -> contents
        Dim pCol As DataColumn
        Dim cCol As DataColumn
        ds = New DataSet()
        ds.Clear()
        If tbl_content IsNot Nothing Then
            tbl_content.Clear()
        End If
        If tbl_sections IsNot Nothing Then
            tbl_sections.Clear()
        End If
        ' Fresh tables on each run restart the auto-increment id of Sections at 0, matching
        ' currentSectionID reset in ReadSnap.
        tbl_sections = New DataTable("Sections") 'init table for sections
        tbl_content = New DataTable("contents") 'init table for contents
        Try
            'create table-schema for sections and contents
            pCol = New DataColumn("id")
            pCol.DataType = System.Type.GetType("System.Int32")
            pCol.AutoIncrement = True
            tbl_sections.Columns.Add(pCol)
            pCol = New DataColumn("Section")
            pCol.DataType = System.Type.GetType("System.String")
            tbl_sections.Columns.Add(pCol)
            cCol = New DataColumn("ID")
            cCol.DataType = System.Type.GetType("System.Int32")
            tbl_content.Columns.Add(cCol)
            cCol = New DataColumn("text")
            cCol.DataType = System.Type.GetType("System.String")
            tbl_content.Columns.Add(cCol)
        Catch ex As Exception
        End Try
        ds = New DataSet()
        ds.Tables.Add(tbl_sections)
        ds.Tables.Add(tbl_content)
    End Sub
    Dim currentRowID As Integer
    Private Sub dataAddSection(ByVal s As String)
        Dim dr As DataRow
        dr = tbl_sections.NewRow
        dr.Item("Section") = s
        Me.tbl_sections.Rows.Add(dr)
        currentRowID = Me.currentSectionID
        Me.TextBox2.Text = "Found section " & Me.currentSectionID & " called " & s & vbCrLf
        ' Lets the form repaint and show the status text during the long read loop.
        Application.DoEvents()
    End Sub


    Private Sub dataAddContents(ByVal s As String)
        Dim dr As DataRow
        dr = tbl_content.NewRow
        ' Content belongs to the header just counted. After the first header, currentSectionID is
        ' 1, so its lines get id 0, that section's auto id. Lines before any header get -1, match
        ' no section row, and are not written by dumpDS.
        dr.Item("id") = Me.currentSectionID - 1
        dr.Item("text") = s
        Me.tbl_content.Rows.Add(dr)
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetAppPath()
        TextBox2.Text = TextBox2.Text & _
        "Need to sort Registry Dumps. Try SnapSort." & vbCrLf & _
        "Open a snp file by clicking [...] and then click [start]." & vbCrLf & _
        "You will get a file ending with .sort with the sorted contents of your Dump." & vbCrLf
    End Sub
    ''' <summary>
    ''' Empties whatever DataSet the grid is bound to, at first DataSet1 and later the previous
    ''' run's set; errors here are ignored.
    ''' </summary>
    Private Sub ClearData()

        Dim ds As DataSet
        ds = CType(DataGrid1.DataSource, DataSet)
        Try
            ds.Tables.Clear()
            If tbl_content IsNot Nothing Then
                tbl_content.Clear()
            End If
            If tbl_sections IsNot Nothing Then
                tbl_sections.Clear()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BindToDataGrid()
        ClearData()
        ' Binds to the new set's Sections table, which ReadSnap fills while the grid is hidden.
        DataGrid1.SetDataBinding(ds, "Sections")
    End Sub

    Private Sub dumpDS(ByRef sw As StreamWriter)
        Dim sc As DataColumn = ds.Tables("Sections").Columns("id")
        Dim cc As DataColumn = ds.Tables("Contents").Columns("ID")
        ' Constraints are not created, so content rows whose id matches no section (such as -1)
        ' are allowed. Column and table names are matched case-insensitively, so "Contents" finds
        ' the "contents" table.
        Dim relation As DataRelation = _
        New DataRelation("parent2Child", sc, cc, False)
        ds.Tables("Contents").ParentRelations.Add(relation)
        Dim r1 As DataRow
        Dim r2 As DataRow
        ' "[[]" is a literal bracket in a LIKE pattern, so this matches headers containing "[HKEY"
        ' anywhere. The second loop writes the remaining sections; both are ordered by header
        ' text, each followed by a blank line.
        For Each r1 In ds.Tables("Sections").Select("Section LIKE '*[[]HKEY*'", "Section")
            sw.WriteLine(r1.Item("Section").ToString)
            For Each r2 In r1.GetChildRows(relation)
                sw.WriteLine(r2.Item("text").ToString)
            Next
            sw.WriteLine("")
        Next
        For Each r1 In ds.Tables("Sections").Select("Section NOT LIKE '*[[]HKEY*'", "Section")
            sw.WriteLine(r1.Item("Section").ToString)
            For Each r2 In r1.GetChildRows(relation)
                sw.WriteLine(r2.Item("text").ToString)
            Next
            sw.WriteLine("")
        Next

    End Sub

    Private ts = New DataGridTableStyle()
    Private AppPath As String

    Private Sub GetAppPath()
        AppPath = System.IO.Path.GetDirectoryName(System.Reflection. _
            Assembly.GetExecutingAssembly().GetName().CodeBase)

        ' CodeBase is a URI, so the leading scheme characters are cut off to leave a file system
        ' path.
        If AppPath.StartsWith("file:") Then
            'clean path
            AppPath = AppPath.Substring(6)
        End If

    End Sub

    Public Class myComparerClass
        Implements IComparer
        ''' <summary>
        ''' Compares only the text from character 40 onward, ignoring case. A shorter line makes
        ''' Substring throw, and ReadSnap then reports that the file could not be read.
        ''' </summary>
        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim x1 As Integer = 40 'set to where you want to start ignore string
            Dim CIComparer As New CaseInsensitiveComparer()
            Return CIComparer.Compare(x.ToString.Substring(x1), y.ToString.Substring(x1))
        End Function
    End Class

End Class
