''' <summary>
''' The HTML Creator's form run in the test process under Xvfb, started in a fresh folder of images made here (the
''' program's folder, mFolder, is set as its start would set it), driven through its own Load, Save, handlers and
''' grid. OK itself is not clicked: after Save it shell-opens the page, which Mono cannot do.
''' </summary>
Public Class FlexHTMLGenTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "WelleLor-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly started As New List(Of Form)

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In started
            form.Dispose()
        Next
        Directory.Delete(folder, True)
    End Sub

    Private Sub MakeImage(ByVal name As String, ByVal format As ImageFormat)
        Using picture As New Bitmap(200, 100)
            picture.Save(Path.Combine(folder, name), format)
        End Using
    End Sub

    ''' <summary>The form shown in the test folder: its Load opens the folder's page, or lists the folder's images.</summary>
    Private Function Start() As FlexHTMLGen
        Dim form As New FlexHTMLGen
        GetType(FlexHTMLGen).GetField("mFolder", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, folder)
        started.Add(form)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Invoke(ByVal form As FlexHTMLGen, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(FlexHTMLGen).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    Private Shared Function Box(ByVal form As Form, ByVal name As String) As TextBox
        Return CType(form.Controls(name), TextBox)
    End Function

    Private Shared Function Grid(ByVal form As Form) As DataGridView
        Return CType(form.Controls("dgImages"), DataGridView)
    End Function

    Private Shared Function Captions(ByVal form As Form) As String()
        Return Grid(form).Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).Value)).ToArray()
    End Function

    Private Function Page(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(folder, name))
    End Function

    <Fact>
    Public Sub New_page_from_the_folder_images_is_written_and_comes_back_as_saved()
        MakeImage("chart.jpg", ImageFormat.Jpeg)
        MakeImage("sales.bmp", ImageFormat.Bmp)
        MakeImage("trend.gif", ImageFormat.Gif)
        Dim form = Start()
        Assert.Equal("New Summary", Box(form, "txFile").Text)
        Assert.Equal({"chart", "sales", "trend"}, Captions(form))
        Box(form, "txHeader").Text = "Weekly usage"
        Box(form, "txDescription").Text = "All licences, week 50"
        Box(form, "txTime").Text = "30"
        Grid(form).Rows(1).Cells(1).Value = "Sales by region"
        Assert.True(CBool(Invoke(form, "Save")))

        Dim text = Page("New Summary.htm")
        Assert.DoesNotMatch("[^\r]\n", text)
        ' Two per row: a break after the second image, and one closing the last row.
        Dim blocks = Regex.Matches(text, "<div class=""thumbnail"">|<br class=""clearboth""/>").Cast(Of Match)().Select(Function(m) m.Value.Substring(1, 3))
        Assert.Equal({"div", "div", "br ", "div", "br "}, blocks)
        Assert.Contains("<span class=""caption""><p>Sales by region</p></span>", text)

        Dim again = Start()
        Assert.Equal({"New Summary", "FENROTOR FlexReport Summary", "Weekly usage", "All licences, week 50", "2", "30"},
                     {"txFile", "txTitle", "txHeader", "txDescription", "txColumns", "txTime"}.Select(Function(n) Box(again, n).Text))
        Assert.Equal({"chart", "Sales by region", "trend"}, Captions(again))
        ' Saved back to the page it came from: no question, and the same page (image heights aside: see the README).
        Using boxes As New MessageBoxes
            Assert.True(CBool(Invoke(again, "Save")))
            Assert.Empty(boxes.Seen)
        End Using
        Dim heights As New Regex("height=""\w+""")
        Assert.Equal(heights.Replace(text, ""), heights.Replace(Page("New Summary.htm"), ""))
    End Sub

    <Theory>
    <InlineData(1, 770)>
    <InlineData(3, 237)>
    <InlineData(9, 59)>
    Public Sub Images_per_row_set_the_thumbnail_width_and_come_back_from_it(ByVal perRow As Integer, ByVal width As Integer)
        MakeImage("chart.jpg", ImageFormat.Jpeg)
        Dim form = Start()
        Box(form, "txColumns").Text = perRow.ToString()
        Invoke(form, "Save")
        Dim text = Page("New Summary.htm")
        Assert.Contains(".thumbnail {float:left; width:" & width & "px;", text)
        Assert.Contains("width=""" & (width - 20) & """", text)
        Assert.Equal(perRow.ToString(), Box(Start(), "txColumns").Text)
    End Sub

    <Fact>
    Public Sub A_page_width_other_than_800_comes_back_with_its_images_per_row()
        MakeImage("chart.jpg", ImageFormat.Jpeg)
        Invoke(Start(), "Save")
        ' Saved at 800 px and 2 per row, with 370 px thumbnails; at 1200 px these make 3 per row.
        File.WriteAllText(Path.Combine(folder, "New Summary.htm"), Page("New Summary.htm").Replace("width: 800px;", "width: 1200px;"))
        Dim again = Start()
        Assert.Equal("3", Box(again, "txColumns").Text)
        Invoke(again, "Save")
        Assert.Contains("#container { width: 1200px; margin: 0 auto;}", Page("New Summary.htm"))
        Assert.Contains(".thumbnail {float:left; width:370px;", Page("New Summary.htm"))
    End Sub

    <Fact>
    Public Sub A_page_that_cannot_be_written_is_not_reported_saved()
        MakeImage("chart.jpg", ImageFormat.Jpeg)
        Dim form = Start()
        ' A folder in the page's place makes the write fail, also for root.
        Directory.CreateDirectory(Path.Combine(folder, "New Summary.htm"))
        Using boxes As New MessageBoxes
            Assert.False(CBool(Invoke(form, "Save")))
            Assert.Equal({"Error occurs when writing to file: " & vbNewLine & folder & "\New Summary.htm"}, boxes.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub Images_per_row_must_be_a_number_other_than_zero()
        Dim form = Start()
        Dim columns = Box(form, "txColumns"), time = Box(form, "txTime")
        Using boxes As New MessageBoxes
            columns.Text = "0"
            Dim e As New CancelEventArgs
            Invoke(form, "txColumns_Validating", columns, e)
            Assert.True(e.Cancel)
            Assert.Equal({"Invalid number of images per rows."}, boxes.Seen)
            Assert.Equal("0", columns.Text)

            columns.Text = "3px"
            e = New CancelEventArgs
            Invoke(form, "txColumns_Validating", columns, e)
            Assert.False(e.Cancel)
            Assert.Equal("3", columns.Text)

            ' A refresh time of 0 passes.
            time.Text = "0"
            e = New CancelEventArgs
            Invoke(form, "txColumns_Validating", time, e)
            Assert.False(e.Cancel)
            Assert.Single(boxes.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub Overwriting_another_page_asks_first()
        MakeImage("chart.jpg", ImageFormat.Jpeg)
        Dim form = Start()
        File.WriteAllText(Path.Combine(folder, "Other.htm"), "kept")
        Box(form, "txFile").Text = "Other"
        Using boxes As New MessageBoxes
            boxes.Answer = "Cancel"
            Assert.False(CBool(Invoke(form, "Save")))
            Assert.Equal("kept", Page("Other.htm"))
            boxes.Answer = "OK"
            Assert.True(CBool(Invoke(form, "Save")))
            Assert.Equal({"Overwrite existing Other.htm file ?", "Overwrite existing Other.htm file ?"}, boxes.Seen)
        End Using
        Assert.Contains("<span class=""caption""><p>chart</p></span>", Page("Other.htm"))
    End Sub

    <Fact>
    Public Sub Delete_removes_selected_rows_or_blanks_selected_captions()
        MakeImage("chart.jpg", ImageFormat.Jpeg)
        MakeImage("sales.bmp", ImageFormat.Bmp)
        MakeImage("trend.gif", ImageFormat.Gif)
        Dim form = Start()
        Dim images = Grid(form)
        images.ClearSelection()
        images.Rows(0).Selected = True
        Invoke(form, "dgImages_KeyDown", images, New KeyEventArgs(Keys.Delete))
        Assert.Equal({"sales", "trend"}, Captions(form))
        ' The image leaves the list Add Images checks too, so it can be added again.
        Dim listed = CType(GetType(FlexHTMLGen).GetField("mImages", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Collection)
        Assert.False(listed.Contains(Path.Combine(folder, "chart.jpg")))

        images.ClearSelection()
        images.Rows(1).Cells(0).Selected = True
        images.Rows(1).Cells(1).Selected = True
        Invoke(form, "dgImages_KeyDown", images, New KeyEventArgs(Keys.Delete))
        Assert.Equal({"sales", ""}, Captions(form))
        Assert.Equal("trend.gif", images.Rows(1).Cells(0).Value)
    End Sub

    ''' <summary>
    ''' While it lives, answers each message box opened on this thread with the button named Answer and keeps the
    ''' box's text. Mono's box is a Form keeping its text in the field msgbox_text; a WinForms timer ticks inside
    ''' the box's modal loop.
    ''' </summary>
    Private NotInheritable Class MessageBoxes
        Implements IDisposable

        Public ReadOnly Seen As New List(Of String)
        Public Answer As String = "OK"
        Private ReadOnly ticks As New System.Windows.Forms.Timer With {.Interval = 50}

        Public Sub New()
            AddHandler ticks.Tick, AddressOf Tick
            ticks.Start()
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible).ToList()
                Seen.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.Controls.OfType(Of Button)().First(Function(b) b.Text = Answer).PerformClick()
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ticks.Dispose()
        End Sub
    End Class
End Class
