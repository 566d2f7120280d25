<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test bodies on a thread of their own, starts the puzzle server's stand-in, and answers
''' the dialogs that the program opens meanwhile.
''' </summary>
Friend Module Ui
    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private Server As PuzzleServer.Server

    Sub Run(ByVal body As Action)
        Dim fault As Exception = Nothing
        Dim th As New Thread(Sub()
                                 Try
                                     body()
                                 Catch ex As Exception
                                     fault = ex
                                 End Try
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.Start()
        th.Join()
        If fault IsNot Nothing Then Throw New Exception(fault.Message, fault)
    End Sub

    ''' <summary>
    ''' A shown main window whose WebPage is the stand-in on a free loopback port.
    ''' </summary>
    Function NewMain() As Main
        If Server Is Nothing Then
            Dim tl As New TcpListener(IPAddress.Loopback, 0)
            tl.Start()
            Dim port As Integer = CType(tl.LocalEndpoint, IPEndPoint).Port
            tl.Stop()
            Server = New PuzzleServer.Server(port, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "puzzles"))
            Server.Start()
            Environment.SetEnvironmentVariable("CLUELESS_WEBPAGE", "http://127.0.0.1:" & port.ToString & "/clueless_helper_server.php")
        End If
        Dim mf As New Main
        mf.Show()
        Return mf
    End Function

    Function TempFile(ByVal ext As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ext)
    End Function

    ''' <summary>
    ''' A grid line of one of the stand-in's puzzle files, such as Data("samurai-2026-12-01", "1").
    ''' </summary>
    Function Data(ByVal puzzle As String, ByVal key As String) As String
        For Each li As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "puzzles", puzzle & ".txt"))
            If li.StartsWith(key & "=") Then Return li.Substring(key.Length + 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Calls act; each form that opens meanwhile is handed to answer, then closed if still open.
    ''' Returns the titles of those forms.
    ''' </summary>
    Function Dialogs(ByVal act As Action, Optional ByVal answer As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim known As New List(Of Form)
        For Each f As Form In Application.OpenForms
            known.Add(f)
        Next
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If known.Contains(f) OrElse Not f.Visible Then Continue For
                                    known.Add(f)
                                    seen.Add(f.Text)
                                    If answer IsNot Nothing Then answer(f)
                                    If f.Visible Then f.Close()
                                    Exit For
                                Next
                            End Sub
        tm.Start()
        Try
            act()
        Finally
            tm.Stop()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Answers a file dialog whose FileName was set beforehand: clicks its Save or Open button.
    ''' </summary>
    Sub Accept(ByVal f As Control)
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso (c.Text = "Save" Or c.Text = "Open") Then
                CType(c, Button).PerformClick()
                Return
            End If
        Next
    End Sub

    Function Member(ByVal ob As Object, ByVal name As String) As Object
        ' WithEvents members are properties over a hidden field.
        Dim fi As FieldInfo = ob.GetType().GetField(name, Any)
        If fi IsNot Nothing Then Return fi.GetValue(ob)
        Return ob.GetType().GetProperty(name, Any).GetValue(ob)
    End Function

    Function Invoke(ByVal ob As Object, ByVal name As String, ParamArray args As Object()) As Object
        Return ob.GetType().GetMethod(name, Any).Invoke(ob, args)
    End Function

    Function PuzzleOf(ByVal mf As Main) As Puzzle
        Return CType(Member(mf, "Puzzle"), Puzzle)
    End Function

    ''' <summary>
    ''' Presses a key as the main window gets it.
    ''' </summary>
    Sub Press(ByVal mf As Main, ByVal kd As Keys)
        Invoke(mf, "ProcessCmdKey", New Message, kd)
    End Sub

    ''' <summary>
    ''' Calls a handler by its name, such as "MenuUndo_Click".
    ''' </summary>
    Sub Click(ByVal mf As Object, ByVal handler As String)
        Invoke(mf, handler, mf, EventArgs.Empty)
    End Sub

    Sub Mouse(ByVal mf As Main, ByVal handler As String, ByVal x As Integer, ByVal y As Integer)
        Invoke(mf, handler, mf, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub
End Module
