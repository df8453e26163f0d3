Imports System.Reflection
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test's hold on the program's windows. A timer on the test's thread answers each message
''' box, input box and file dialog as soon as it shows: the default button, or the next of
''' Replies (a button's text, or the text to type into an input box). Dispose closes every window.
''' </summary>
Friend Class Ui
    Implements IDisposable

    Public ReadOnly Replies As New Queue(Of String)
    ''' <summary>Captions of the boxes answered, in order.</summary>
    Public ReadOnly Seen As New List(Of String)
    Private WithEvents Tick As New Timer With {.Interval = 50}
    Private Last As Form

    Public Sub New()
        Tick.Start()
    End Sub

    ''' <summary>The menu, opened as the program opens it.</summary>
    Public Function Menu() As Bars3Menu
        Dim f As New Bars3Menu
        f.Show()
        Return f
    End Function

    ''' <summary>The newest open form of type T.</summary>
    Public Shared Function Find(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>A fresh copy of a file of tests/data, in a folder of its own.</summary>
    Public Shared Function Data(ByVal name As String, Optional ByVal folder As String = "") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "bars3d-" & Guid.NewGuid().ToString("N"), folder)
        Directory.CreateDirectory(dir)
        Dim file As String = Path.Combine(dir, name)
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), file)
        Return file
    End Function

    ''' <summary>
    ''' The rows of numbers under a heading of a result file, up to the first line that does not
    ''' start with a number. skip lines between (the names of the columns) are passed over.
    ''' </summary>
    Public Shared Function Rows(ByVal file As String, ByVal heading As String, Optional ByVal skip As Integer = 1) As List(Of Double())
        Dim lines As String() = IO.File.ReadAllLines(file)
        Dim result As New List(Of Double())
        Dim i As Integer = Array.IndexOf(lines, heading) + 1 + skip
        Dim v As Double
        Do While i < lines.Length AndAlso Double.TryParse(lines(i).Split(","c)(0), v)
            result.Add(lines(i).Split(","c).Select(Function(s) Double.Parse(s)).ToArray())
            i += 1
        Loop
        Return result
    End Function

    ''' <summary>Raises a protected event method of a control, as the user's key or mouse would.</summary>
    Public Shared Sub Raise(ByVal c As Control, ByVal name As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
    End Sub

    Private Sub Tick_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tick.Tick
        Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
        If f Is Nothing OrElse f.GetType().Assembly Is GetType(Bars3Menu).Assembly Then
            Last = Nothing
            Exit Sub
        End If
        If f Is Last OrElse Not f.Visible Then Exit Sub
        Last = f
        Seen.Add(f.Text)
        Dim button As Button = CType(f.AcceptButton, Button)
        Dim box As TextBox = f.Controls.OfType(Of TextBox)().FirstOrDefault()
        Dim buttons = f.Controls.OfType(Of Button)()
        If box IsNot Nothing Then
            box.Text = Replies.Dequeue()
        ElseIf Replies.Count > 0 AndAlso buttons.Any(Function(b) b.Text = Replies.Peek()) Then
            Dim text As String = Replies.Dequeue()
            button = buttons.First(Function(b) b.Text = text)
        End If
        ' The click runs after this tick, so that a box it opens is answered by the next tick.
        f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Stop()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub
End Class
