Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests' window work on one thread with a message loop, as the program does, and
''' answers the modal dialogs that the program opens.
''' </summary>
Public Module Ui
    Private host As Control
    Public ReadOnly Documents As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "/ALP"

    ''' <summary>
    ''' The thread starts with the first call, and shows the main window as the program does.
    ''' </summary>
    Private Sub Start()
        ' The program reads its data files from Application.StartupPath, which is the test
        ' runner's folder here: they are laid there as an installation lays them beside the program.
        Dim built As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
        For Each file As String In Directory.GetFiles(built, "*", SearchOption.AllDirectories).Where(Function(f) Not f.StartsWith(built & "/bin"))
            Dim target As String = Application.StartupPath & file.Substring(built.Length)
            If Not IO.File.Exists(target) And file.Contains("/") And Not Path.GetDirectoryName(file).Equals(built) Then
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                IO.File.Copy(file, target)
            End If
        Next
        Dim ready As New ManualResetEvent(False)
        Dim thread As New Thread(Sub()
                                     host = New Control()
                                     host.CreateControl()
                                     LabelPrint.My.MyProject.Forms.frmMain.Show()
                                     ready.Set()
                                     Application.Run()
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ready.WaitOne()
    End Sub

    Public ReadOnly Property Main As frmMain
        Get
            Return LabelPrint.My.MyProject.Forms.frmMain
        End Get
    End Property

    Public Sub Run(ByVal action As Action)
        Dim failure As Exception = Nothing
        If host Is Nothing Then Start()
        host.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Runs action while every modal window that opens is closed with result; returns what they
    ''' showed (a message box its text, any other window its type name). fill may first fill in
    ''' and confirm any other window.
    ''' </summary>
    Public Function Answering(ByVal result As DialogResult, ByVal action As Action, Optional ByVal fill As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Run(Sub()
                Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick, Sub()
                                           For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               If f.Modal And f.Visible Then
                                                   seen.Add(If(TypeOf f Is frmMessagebox, CType(f, frmMessagebox).lblText.Text, f.GetType().Name))
                                                   If fill IsNot Nothing And Not TypeOf f Is frmMessagebox Then fill(f)
                                                   If f.Visible Then f.DialogResult = result
                                               End If
                                           Next
                                       End Sub
                timer.Start()
                Try
                    action()
                Finally
                    timer.Dispose()
                End Try
            End Sub)
        Return seen
    End Function

    ''' <summary>
    ''' Runs a form's own event handler, as a click on a control without PerformClick does.
    ''' </summary>
    Public Sub Handle(ByVal form As Form, ByVal handler As String, Optional ByVal e As EventArgs = Nothing)
        Dim method = form.GetType().GetMethods(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).First(Function(m) m.Name = handler)
        method.Invoke(form, {form, If(e, EventArgs.Empty)})
    End Sub

    Public Function Words(ByVal section As String) As Hashtable
        If host Is Nothing Then Start()
        Return New Utilities().ReadLanguagesWithNames(section)
    End Function

    ''' <summary>
    ''' The label editor as frmMain opens it behind the licence check, with a new 70x37 sheet label.
    ''' </summary>
    Public Function NewEditor() As frmLabelEditor
        Dim editor As New frmLabelEditor("903785446")
        editor.MdiParent = Main
        editor.Show()
        editor.newLabel("Sheet Labels", "70x37")
        Return editor
    End Function

    Public Function OpenChild(Of T As Form)() As T
        Return Main.MdiChildren.OfType(Of T)().FirstOrDefault()
    End Function

    Public Sub CloseChildren()
        For Each child As Form In Main.MdiChildren
            child.Dispose()
        Next
    End Sub
End Module
