<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 through its own controls and menus, as a user does.
''' </summary>
Friend Module FormDriver

    Friend ReadOnly ShiftJis As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")

    ''' <summary>
    ''' Shows a new Form1 and gives the answer to the prompt that it raises on start.
    ''' </summary>
    Friend Function ShowForm(answer As DialogResult, Optional ByRef caption As String = Nothing) As Form1
        Dim form As New Form1()
        Dim prompt As Form = Nothing
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    prompt = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot form)
                    If prompt IsNot Nothing Then
                        timer.Stop()
                        prompt.DialogResult = answer
                    End If
                End Sub
            timer.Start()
            form.Show()
            Dim limit As Date = Now.AddSeconds(10)
            While prompt Is Nothing AndAlso Now < limit
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
        End Using
        If prompt IsNot Nothing Then caption = prompt.Text
        Return form
    End Function

    Friend Sub Click(form As Form, name As String)
        Dim found As Control() = form.Controls.Find(name, True)
        If found.Length > 0 Then
            CType(found(0), Button).PerformClick()
        Else
            MenuItem(form.MainMenuStrip.Items, name).PerformClick()
        End If
    End Sub

    Private Function MenuItem(items As ToolStripItemCollection, name As String) As ToolStripMenuItem
        For Each item As ToolStripMenuItem In items
            If item.Name = name Then Return item
            Dim inner As ToolStripMenuItem = MenuItem(item.DropDownItems, name)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Friend Function Lines(form As Form) As List(Of String)
        Return CType(form.Controls("lstTest"), ListBox).Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
    End Function

    Friend Function Status(form As Form) As String
        Return form.Controls("COMMENT").Text
    End Function

    ''' <summary>
    ''' The folder that the FTP stand-in serves (tests/run sets FTP_ROOT).
    ''' </summary>
    Friend Function OnServer(file As String) As String
        Return IO.Path.Combine(Environment.GetEnvironmentVariable("FTP_ROOT"), file)
    End Function

    ''' <summary>
    ''' The program's folder, where it writes TestReport.txt.
    ''' </summary>
    Friend Function InProgramFolder(file As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Form1).Assembly.Location), file)
    End Function

End Module
