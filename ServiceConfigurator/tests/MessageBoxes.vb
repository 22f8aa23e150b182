''' <summary>
''' Test helper: while it lives, answers every message box the code under test opens on this thread with the
''' button named by Answer, and records each box's text. Mono's message box is a Form whose text sits in the
''' private field msgbox_text; a WinForms timer keeps ticking inside the box's modal loop.
''' </summary>
Friend NotInheritable Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Public Answer As String = "OK"
    Private ReadOnly m_Timer As New Timer With {.Interval = 50}

    Public Sub New()
        AddHandler m_Timer.Tick, AddressOf Tick
        m_Timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible Then
                Seen.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                Dim button As Button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = Answer)
                If button Is Nothing Then button = box.Controls.OfType(Of Button)().First()
                button.PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Clicks the button and returns the texts of the boxes it opened.</summary>
    Public Function Click(ByVal button As Button) As List(Of String)
        Seen.Clear()
        button.PerformClick()
        Application.DoEvents()
        Return New List(Of String)(Seen)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
