Imports System.IO
Imports System.Reflection
Imports RentManager

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs the program against its own Rent Manager stand-in, started from the shipped data
''' on a free loopback port; the program's setting points at it, with no one signed in at location 1.
''' Disposing stops it and closes the forms the test left open.
''' </summary>
Public NotInheritable Class StandIn
    Implements IDisposable

    Public ReadOnly Server As StandInServer
    Public ReadOnly Outbox As String = Path.Combine(Path.GetTempPath(), "ellalin-outbox-" & Guid.NewGuid().ToString("N"))

    Sub New()
        Server = New StandInServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json"), Outbox)
        Server.Start(0)
        EllaLin.My.MySettings.Default("RentManagerRestURL") = Server.BaseUrl
        EllaLin.EllaLinGlobal.PFSecurity = New EllaLin.CaldezoSecurity
        EllaLin.EllaLinGlobal.PFSettings.RentManagerLocation = 1
    End Sub

    ''' <summary>The rows of one of the stand-in's resources, as it holds them now.</summary>
    Public Function Rows(resource As String) As List(Of Newtonsoft.Json.Linq.JObject)
        Return Server.Data.Resource(resource).Rows
    End Function

    ''' <summary>
    ''' Logs in through the login window as the program starts, and hands back the main window.
    ''' </summary>
    Public Function LogIn(Optional userName As String = "admin", Optional password As String = "admin123") As EllaLin.FMDIMain
        Dim loginWindow As New EllaLin.FLogin
        loginWindow.Show()
        loginWindow.TxtUserName.Text = userName
        loginWindow.TxtPassword.Text = password
        loginWindow.CbOK.PerformClick()
        Return Application.OpenForms.OfType(Of EllaLin.FMDIMain)().LastOrDefault()
    End Function

    ''' <summary>Clicks a tool button of the main window and hands back the tool form it opened.</summary>
    Public Shared Function OpenTool(Of T As Form)(main As EllaLin.FMDIMain, button As ToolStripButton) As T
        button.PerformClick()
        Return main.MdiChildren.OfType(Of T)().Single()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
            f.Dispose()
        Next
        Server.Dispose()
        If Directory.Exists(Outbox) Then Directory.Delete(Outbox, True)
    End Sub
End Class

''' <summary>
''' Answers the modal dialogs (message boxes and the program's own dialogs) that a test's next steps
''' open: each new modal form gets the next answer, or OK when none is left, and what it said is
''' kept in Shown ("caption: text").
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly _answers As Queue(Of Action(Of Form))
    Private ReadOnly _seen As New HashSet(Of Form)
    Private ReadOnly _timer As New Timer With {.Interval = 30}

    Sub New(ParamArray answers As Action(Of Form)())
        _answers = New Queue(Of Action(Of Form))(answers)
        For Each f As Form In Application.OpenForms
            _seen.Add(f)
        Next
        AddHandler _timer.Tick, AddressOf Answer
        _timer.Start()
    End Sub

    Public Shared ReadOnly Yes As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Yes
    Public Shared ReadOnly No As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.No
    Public Shared ReadOnly OK As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.OK
    Public Shared ReadOnly Cancel As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Cancel

    ''' <summary>All that was shown, one dialog a line.</summary>
    Public ReadOnly Property Text As String
        Get
            Return String.Join(Environment.NewLine, Shown)
        End Get
    End Property

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal AndAlso f.Visible AndAlso _seen.Add(f) Then
                Shown.Add(f.Text & ": " & Describe(f))
                If _answers.Count > 0 Then _answers.Dequeue()(f) Else OK(f)
            End If
        Next
    End Sub

    ''' <summary>The text a message box shows is held in its private fields.</summary>
    Private Shared Function Describe(f As Form) As String
        Dim texts = f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly) _
            .Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f))).Where(Function(s) Not String.IsNullOrEmpty(s))
        Return String.Join(" ", texts)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
