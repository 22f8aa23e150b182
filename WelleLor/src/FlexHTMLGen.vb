' Builds an HTML image gallery page by filling placeholder tokens in the template held in txHTML,
' and can reload a page it generated earlier to repopulate the form. On load, the first .htm file
' in the working folder, if there is one, is parsed by InitVariables. Otherwise every image in
' that folder is listed. Each grid row keeps its image's full path in Tag, and mImages holds the
' same paths as keys so no image is added twice. Save writes the page, and cmdOK_Click then opens
' it through the shell. mChanged tracks unsaved edits so cmdOpen_Click can offer to save before
' loading another page.
Partial Public Class FlexHTMLGen
    ''' <summary>
    ''' Keyed by full image path and kept in step with the grid rows; InitVariables clears both
    ''' together and row deletion removes from both.
    ''' </summary>
    Private mImages As New Collection
    ''' <summary>
    ''' Page width in pixels, read back from the #container rule; InitVariables resets values under
    ''' 200 to 800.
    ''' </summary>
    Private mContainerWidth As Integer = 800
    ''' <summary>
    ''' File name with extension of the page last loaded, or empty for a new page; Save compares it
    ''' to skip the overwrite prompt when saving back to the same file.
    ''' </summary>
    Private minitFile As String = ""
    ''' <summary>
    ''' Folder holding the images and the output page; cmdOpen_Click moves it to the opened page's
    ''' folder.
    ''' </summary>
    Private mFolder As String = Application.StartupPath
    Private mChanged As Boolean


    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub txColumns_TextChanged(sender As Object, e As EventArgs) Handles txColumns.TextChanged, txTitle.TextChanged, txTime.TextChanged, txHeader.TextChanged, txFile.TextChanged, txDescription.TextChanged
        mChanged = True
    End Sub

    ''' <summary>
    ''' Skipped while Cancel is active so the form can still close. Val reads only a leading number,
    ''' so "abc" gives 0; zero is rejected for columns because Save divides by it, while a zero time
    ''' is just written back as "0".
    ''' </summary>
    Private Sub txColumns_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txColumns.Validating, txTime.Validating
        If Not ActiveControl Is cmdCancel Then
            Dim iNumber As Integer = Val(sender.Text)
            If iNumber = 0 AndAlso sender Is txColumns Then
                MsgBox("Invalid number of images per rows.")
                txColumns.SelectAll()
                e.Cancel = True
            Else
                sender.Text = iNumber.ToString()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty name sends InitVariables down its new-page branch.
    ''' </summary>
    Private Sub FlexHTMLGen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sName As String = ""
        Dim fnames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = _
  My.Computer.FileSystem.GetFiles(mFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.htm")
        If fnames.Count > 0 Then
            sName = fnames(0)
        End If
        InitVariables(sName)
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim OpenF As New OpenFileDialog
        OpenF.Filter = "Image files|*.png;*.jpg;*.gif;*.bmp;*.jpeg"
        OpenF.FilterIndex = 0
        OpenF.Title = "Select images"
        OpenF.InitialDirectory = mFolder
        OpenF.RestoreDirectory = True
        OpenF.Multiselect = True
        If OpenF.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Cleared so that only the newly added rows, which AddFile marks selected, end up
            ' highlighted.
            dgImages.ClearSelection()
            For Each s As String In OpenF.FileNames
                If Not mImages.Contains(s) Then
                    AddFile(s, True)
                    mChanged = True
                End If
            Next
        End If
    End Sub


    Private Sub dgImages_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgImages.CellValueChanged
        mChanged = True
    End Sub

    Private Sub dgImages_KeyDown(sender As Object, e As KeyEventArgs) Handles dgImages.KeyDown
        ' With whole rows selected, Delete removes them from the grid and mImages; otherwise it
        ' only blanks selected caption cells in column 1.
        If e.KeyCode = Keys.Delete Then 'delete row
            If dgImages.SelectedRows.Count > 0 Then
                ' SelectedRows shrinks as each row is removed, so the first entry is taken each
                ' time instead of iterating a collection that changes underneath.
                Do While dgImages.SelectedRows.Count > 0
                    Dim row As DataGridViewRow = dgImages.SelectedRows(0)
                    mImages.Remove(row.Tag.ToString)
                    dgImages.Rows.Remove(row)
                Loop
            Else
                For Each cell As DataGridViewCell In dgImages.SelectedCells
                    If cell.ColumnIndex = 1 Then
                        cell.Value = ""
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses a page written by Save line by line, so it depends on each tag sitting on its own
    ''' line. Each line is handled by the first Like pattern it matches, and the parsed values pass
    ''' through the defaults at the end.
    ''' </summary>
    Private Sub InitVariables(Optional ByVal htmpath As String = "")
        Dim pageLines() As String
        Dim pageLine, fpath, fdesc As String
        Dim columnCount, iTime As Integer
        fpath = ""
        fdesc = ""
        dgImages.Rows.Clear()
        mImages.Clear()
        If Not htmpath = "" Then
            Dim thumbWidth As Integer
            minitFile = My.Computer.FileSystem.GetName(htmpath)
            ' Keeps the name up to the first dot: "report.v2.htm" gives "report".
            txFile.Text = minitFile.Split(".")(0)
            Dim folder, parentfolder As String
            folder = mFolder & "\"
            parentfolder = My.Computer.FileSystem.GetParentPath(folder) & "\"

            pageLines = Split(My.Computer.FileSystem.ReadAllText(htmpath), vbNewLine)
            If pageLines.Length > 0 Then
                For Each pageLine In pageLines
                    ' After the prefix and CONTENT=" are stripped the line starts with the
                    ' seconds, e.g. "15; ..." gives 15 through Val.
                    If pageLine Like "*<META HTTP-EQUIV=""REFRESH""*" Then
                        pageLine = Replace(pageLine, "<META HTTP-EQUIV=""REFRESH""", "")
                        pageLine = Replace(pageLine, "CONTENT=""", "").Trim
                        iTime = Val(pageLine)
                    ElseIf pageLine Like "*[#]container*{ width: *px; margin: 0 auto;}*" Then
                        pageLine = Replace(pageLine, "#container", "")
                        pageLine = Replace(pageLine, " ", "")
                        pageLine = Replace(pageLine, "{width:", "")
                        mContainerWidth = Val(pageLine)
                    ElseIf pageLine Like "*<p class=""description"">*" Then
                        pageLine = Replace(pageLine, "<p class=""description"">", "")
                        pageLine = Replace(pageLine, "</p>", "")
                        txDescription.Text = pageLine.Trim
                    ElseIf pageLine Like "*<h2>*</h2>*" Then
                        pageLine = Replace(pageLine, "<h2>", "")
                        pageLine = Replace(pageLine, "</h2>", "")
                        txHeader.Text = pageLine.Trim
                    ElseIf pageLine Like "*<h1>*</h1>*" Then
                        pageLine = Replace(pageLine, "<h1>", "")
                        pageLine = Replace(pageLine, "</h1>", "")
                        txTitle.Text = pageLine.Trim
                    ElseIf pageLine Like "*.thumbnail {float:left; width:*" Then
                        pageLine = Replace(pageLine, ".thumbnail {float:left; width:", "").Trim
                        thumbWidth = Val(pageLine)
                        ' Inverse of the thumbnail width Save writes, so the column count survives
                        ' a reopen: 800 px and 3 per row give 800/3 - 30 = 237, and 800 / (237 +
                        ' 30) rounds to 3. It uses whatever mContainerWidth holds when this line is reached.
                        columnCount = CInt(mContainerWidth / (thumbWidth + 30))
                    ElseIf pageLine Like "*<img src=""*" Then
                        pageLine = Replace(pageLine, "<img src=""", "")
                        fpath = pageLine.Split("""")(0)
                        ' "../" is replaced before "./" because "./" also occurs inside "../".
                        fpath = Replace(fpath, "../", parentfolder)
                        fpath = Replace(fpath, "./", folder)
                        fpath = Replace(fpath, "/", "\").Trim
                    ElseIf pageLine Like "*<span class=""caption""><p>*</p></span>*" Then
                        pageLine = Replace(pageLine, "<span class=""caption""><p>", "")
                        fdesc = Replace(pageLine, "</p></span>", "")
                        ' The caption is passed explicitly, so an empty caption stays empty
                        ' instead of being derived from the file name.
                        AddFile(fpath, False, fdesc)
                    End If
                Next
            End If
        Else
            minitFile = ""
            txFile.Text = "New Summary"
            txTitle.Text = "FENROTOR FlexReport Summary"
            ' New page: every top-level image in the folder is listed, with its caption derived
            ' from its name.
            Dim fnames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = _
   My.Computer.FileSystem.GetFiles(mFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.PNG", "*.jpg", "*.jpeg", "*.bmp", "*.gif")
            For Each fpath In fnames
                AddFile(fpath, False, vbNewLine)
            Next

        End If
        If mContainerWidth < 200 Then
            mContainerWidth = 800
        End If
        If columnCount <= 0 Then
            columnCount = 2
        End If
        txColumns.Text = columnCount.ToString()
        If iTime <= 0 Then
            iTime = 15
        End If
        txTime.Text = iTime.ToString()
        ' Cleared last because filling the text boxes above fired TextChanged and set it.
        mChanged = False
    End Sub

    ''' <summary>
    ''' Column 0 shows the file name and column 1 the caption. A fileDesc of vbNewLine means "derive
    ''' the caption": "cat.jpg" gives "cat". If GetName fails, the name stays empty and the row is
    ''' still added.
    ''' </summary>
    Private Sub AddFile(ByVal filepath As String, Optional ByVal Selected As Boolean = False, Optional ByVal fileDesc As String = vbNewLine)
        Dim fileName As String = ""
        Try
            fileName = My.Computer.FileSystem.GetName(filepath)
        Catch ex As Exception
        End Try
        Dim rIdx As Integer = dgImages.Rows.Add
        dgImages.Rows.Item(rIdx).Cells(0).Value = fileName
        If fileDesc = vbNewLine Then
            dgImages.Rows.Item(rIdx).Cells(1).Value = fileName.Split(".")(0)
        Else
            dgImages.Rows.Item(rIdx).Cells(1).Value = fileDesc
        End If
        dgImages.Rows.Item(rIdx).Tag = filepath
        ' Collection.Add raises an error for a key already present; cmdAdd_Click checks Contains
        ' first.
        mImages.Add(filepath, filepath)
        dgImages.Rows.Item(rIdx).Selected = Selected
    End Sub


    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If Save() Then
            ' Same path Save just wrote; with the shell, the system's handler for .htm files
            ' displays it.
            Dim hPath As String = mFolder & "\" & txFile.Text & ".htm"
            Dim psi As ProcessStartInfo = New ProcessStartInfo()
            psi.FileName = hPath

            'This property takes a True or a False value.  
            'True indicates that the OS shell should be used to start the process.  
            'The default value for this property is True.    
            psi.UseShellExecute = True
            Process.Start(psi)
            Me.Close()
        End If
    End Sub

    Private Function Save() As Boolean
        Dim column As Integer = 0
        Dim imagePath, fileName, caption, pageText As String
        Dim imageText As String = ""
        Dim outputFile As String = mFolder & "\" & txFile.Text & ".htm"
        Dim thumbWidth, columnCount As Integer
        Dim folder, parentfolder As String
        Dim imageSize As Size
        Dim iHeight As Integer
        ' The prompt appears only when saving under a name other than the loaded file's, compared
        ' case-insensitively.
        If Not minitFile.ToUpper = txFile.Text.ToUpper & ".HTM" Then
            If My.Computer.FileSystem.FileExists(outputFile) Then
                If MsgBox("Overwrite existing " & txFile.Text & ".htm file ?", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                    Me.txFile.Focus()
                    Me.txFile.SelectAll()
                    Return False
                End If
            End If
        End If

        folder = mFolder & "\"
        parentfolder = My.Computer.FileSystem.GetParentPath(folder) & "\"
        columnCount = Val(txColumns.Text)
        thumbWidth = CInt(mContainerWidth / columnCount) - 30
        ' Each token is replaced everywhere it occurs in the template; widths get a "px" suffix.
        pageText = Replace(txHTML.Text, "ReportTitle", txTitle.Text)
        pageText = Replace(pageText, "AutoRefreshTime", txTime.Text)
        pageText = Replace(pageText, "ContainerWidth", mContainerWidth.ToString & "px")
        pageText = Replace(pageText, "thumbnailwidth", thumbWidth.ToString & "px")
        pageText = Replace(pageText, "ReportDescription", txDescription.Text)
        pageText = Replace(pageText, "ReportHeader", txHeader.Text)

        For Each dRow As DataGridViewRow In dgImages.Rows
            imagePath = dRow.Tag.ToString()
            fileName = dRow.Cells(0).Value
            caption = dRow.Cells(1).Value
            column = column + 1
            Try

                imageSize = GetImageSize(imagePath)
                ' Height keeps the aspect ratio at the displayed width thumbWidth - 20: a 600x400
                ' image at 217 gives 400*217/600 = 144.67, rounded to 145. Any failure leaves 0,
                ' written as "auto".
                iHeight = CInt((imageSize.Height * (thumbWidth - 20)) / imageSize.Width)
            Catch ex As Exception
                iHeight = 0
            End Try
            ' Folder and parent-folder prefixes become "./" and "../", mirroring InitVariables;
            ' other paths stay absolute with slashes flipped.
            imagePath = Replace(imagePath, folder, "./")
            imagePath = Replace(imagePath, parentfolder, "../")
            imagePath = Replace(imagePath, "\", "/")

            imageText &= vbNewLine & "<div class=""thumbnail"">"
            imageText &= vbNewLine & "<a href=""" & imagePath & """ title=""" & fileName & """>"
            imageText &= vbNewLine & "<img src=""" & imagePath & """ width=""" & (thumbWidth - 20).ToString() & """ height=""" & IIf(iHeight = 0, "auto", iHeight.ToString()) & """ alt="""" border=""0.5"">"
            imageText &= vbNewLine & "</a>"
            imageText &= vbNewLine & "<span class=""caption""><p>" & caption & "</p></span>" & vbNewLine & "</div>"
            ' After every columnCount images a clearing break starts a new row.
            If column = columnCount Then
                imageText &= vbNewLine & "<br class=""clearboth""/><br/>"
                column = 0
            End If
            imageText &= vbNewLine & vbNewLine
        Next
        ' Closing break after the last row, whether full or partial.
        imageText &= vbNewLine & "<br class=""clearboth""/><br/>"
        pageText = Replace(pageText, "<!-- ImageList -->", imageText)
        Try
            ' False overwrites any existing file rather than appending.
            My.Computer.FileSystem.WriteAllText(outputFile, pageText, False)
        Catch ex As Exception
            Err.Clear()
            MsgBox("Error occurs when writing to file: " & vbNewLine & outputFile)
            ' Returning False makes cmdOK_Click stay open and cmdOpen_Click abort the load.
            Return False
        End Try
        Return True

    End Function

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click
        Dim Openf As New OpenFileDialog
        Openf.Filter = "Htm files|*.htm"
        Openf.FilterIndex = 0
        Openf.Title = "Select a FENROTOR FlexReport Summary htm file"
        Openf.InitialDirectory = mFolder
        Openf.RestoreDirectory = True
        Openf.Multiselect = False
        If mChanged Then
            Dim iResult As MsgBoxResult = MsgBox("Do you want to save changes ?", MsgBoxStyle.YesNoCancel)
            If iResult = MsgBoxResult.Cancel Then
                Exit Sub
            ElseIf iResult = MsgBoxResult.Yes Then
                If Not Save() Then Exit Sub
            End If
        End If

        If Openf.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim sPath As String = Openf.FileName
            ' Moving the folder keeps relative image paths resolving and later saves going beside
            ' the opened page.
            mFolder = My.Computer.FileSystem.GetParentPath(sPath)
            InitVariables(sPath)
        End If
    End Sub

    ''' <summary>
    ''' A temporary PictureBox in AutoSize mode takes the image's pixel size; both are disposed
    ''' afterwards. Load throws for unreadable files, which Save catches.
    ''' </summary>
    Function GetImageSize(imagepath As String) As Size
        Using p As New PictureBox
            p.Load(imagepath)
            Using p.Image
                p.SizeMode = PictureBoxSizeMode.AutoSize
                Return p.Size
            End Using
        End Using
    End Function

End Class
