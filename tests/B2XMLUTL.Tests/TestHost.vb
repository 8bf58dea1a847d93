Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests on one UI thread (the forms' default instances are per thread), starts frmMain
''' as frmMain_Load does after its checks (the licence check ends the process here, so the form is
''' never shown), and answers the program's message boxes and file dialogs (Mono's own forms).
''' </summary>
Friend Module TestHost
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private UiThread As Thread
    ''' <summary>A window of the UI thread, to reach it while it waits in a dialog.</summary>
    Private Pump As Control
    ''' <summary>Set once the UI thread did not come back: later tests fail at once instead of waiting.</summary>
    Private Stuck As String

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Answers As New Queue(Of Object)

    Public Sub OnUi(ByVal Body As Action)
        SyncLock Work
            If UiThread Is Nothing Then
                UiThread = New Thread(Sub()
                                          Pump = New Control()
                                          Pump.Handle.ToString()
                                          For Each A As Action In Work.GetConsumingEnumerable()
                                              A()
                                          Next
                                      End Sub)
                UiThread.SetApartmentState(ApartmentState.STA)
                UiThread.IsBackground = True
                UiThread.Start()
            End If
        End SyncLock
        If Stuck IsNot Nothing Then Throw New TimeoutException(Stuck)
        Dim Failure As Exception = Nothing
        Dim Done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         Body()
                     Catch ex As Exception
                         Failure = ex
                     Finally
                         Done.Set()
                     End Try
                 End Sub)
        If Not Done.Wait(TimeSpan.FromMinutes(2)) Then
            ' A dialog nobody answers (or a wait outside any dialog): fail, naming the open windows,
            ' and cancel the dialogs so that the next tests can run.
            Stuck = "The UI thread did not come back within 2 minutes. Open windows: " &
                String.Join(", ", Application.OpenForms.Cast(Of Form)().Select(Function(F) F.GetType().Name & "「" & F.Text & "」" & If(F.Visible, "", " (hidden)")))
            Pump.BeginInvoke(Sub()
                                 For Each F As Form In Application.OpenForms.Cast(Of Form)().Where(Function(X) X.Visible AndAlso X.Modal).ToList()
                                     F.DialogResult = DialogResult.Cancel
                                 Next
                             End Sub)
            Dim Message As String = Stuck
            If Done.Wait(TimeSpan.FromSeconds(30)) Then Stuck = Nothing
            Throw New TimeoutException(Message)
        End If
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub

    ''' <summary>frmMain's default instance, on the UI thread.</summary>
    Public ReadOnly Property Main As frmMain
        Get
            Return B2_XMLUTL.My.MyProject.Forms.frmMain
        End Get
    End Property

    ''' <summary>What frmMain_Load does after the mutex and licence checks, as at each start.</summary>
    Public Sub StartMain()
        F_MYBasePathSet()
        ' The test host's start path is not the program's: point it at the program's folder.
        g_MYBasePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        F_FNAMESet()
        F_GetActivePerlPath(g_ActivePerlPath)
        g_PerlPath = g_ActivePerlPath
        F_DeleteDirectory(g_B2xmlUTLTempFolder)
        F_MakeFolder(g_B2xmlUTLTempFolder)
        F_LoadMCLFile()
        F_MakeDataSetTable()
        Main.F_SetMainDefault(0)
        ' On screen the tab control has its window; Mono raises SelectedIndexChanged only then.
        Main.TabControl.Handle.ToString()
    End Sub

    ''' <summary>A fresh folder for one test's files.</summary>
    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "b2xtest", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Public Function WriteText(ByVal Folder As String, ByVal Name As String, ByVal Text As String, Optional ByVal Enc As Encoding = Nothing) As String
        Dim FileName As String = Path.Combine(Folder, Name)
        File.WriteAllText(FileName, Text, If(Enc, New UTF8Encoding(False)))
        Return FileName
    End Function

    ''' <summary>
    ''' Runs Body on the UI thread, answering each dialog it opens with the next answer: a
    ''' DialogResult for a message box (its text goes to Messages), a path for a file dialog
    ''' (Nothing cancels it). Returns the messages shown.
    ''' </summary>
    Public Function WithAnswers(ByVal Body As Action, ByVal ParamArray Given() As Object) As List(Of String)
        OnUi(Sub()
                 Messages.Clear()
                 Answers.Clear()
                 For Each A As Object In Given
                     Answers.Enqueue(A)
                 Next
                 Using Tick As New System.Windows.Forms.Timer()
                     Tick.Interval = 30
                     AddHandler Tick.Tick, AddressOf AnswerDialog
                     Tick.Start()
                     Body()
                 End Using
             End Sub)
        Return New List(Of String)(Messages)
    End Function

    Private Sub AnswerDialog(ByVal sender As Object, ByVal e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not F.Visible OrElse F.Tag Is "answered" Then Continue For
            Dim Answer As Object = If(Answers.Count > 0, Answers.Peek(), Nothing)
            If F.GetType().Name = "MessageBoxForm" Then
                F.Tag = "answered"
                Messages.Add(CStr(FieldOf(F, "msgbox_text")))
                If TypeOf Answer Is DialogResult Then Answers.Dequeue() Else Answer = DialogResult.Cancel
                F.DialogResult = CType(Answer, DialogResult)
            ElseIf F.GetType().Name = "DialogForm" AndAlso TypeOf FieldOf(F, "owner") Is FileDialog Then
                F.Tag = "answered"
                ' Mono shows a file dialog's one form each time: answer it again once it has hidden.
                RemoveHandler F.VisibleChanged, AddressOf Unanswer
                AddHandler F.VisibleChanged, AddressOf Unanswer
                Dim Dialog As FileDialog = CType(FieldOf(F, "owner"), FileDialog)
                If TypeOf Answer Is String Then
                    Answers.Dequeue()
                    CType(FieldOf(Dialog, "fileNameComboBox", GetType(FileDialog)), ComboBox).Text = CStr(Answer)
                    GetType(FileDialog).GetMethod("OnClickOpenSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Dialog, New Object() {Nothing, EventArgs.Empty})
                Else
                    If Answers.Count > 0 AndAlso Answer Is Nothing Then Answers.Dequeue()
                    F.DialogResult = DialogResult.Cancel
                End If
            End If
        Next
    End Sub

    Private Sub Unanswer(ByVal sender As Object, ByVal e As EventArgs)
        If Not CType(sender, Form).Visible Then CType(sender, Form).Tag = Nothing
    End Sub

    Private Function FieldOf(ByVal Target As Object, ByVal Name As String, Optional ByVal Owner As Type = Nothing) As Object
        Return If(Owner, Target.GetType()).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Target)
    End Function
End Module
