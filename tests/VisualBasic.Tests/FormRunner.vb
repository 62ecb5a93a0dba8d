Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a form test on a thread of its own and answers the message boxes that the form shows,
''' keeping their texts; other modal dialogs go to OnDialog, once each.
''' </summary>
Public Class FormRunner
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>A failure here closes the dialog and fails the test.</summary>
    Public OnDialog As Action(Of Form)
    Private ReadOnly Seen As New List(Of Form)
    Private Failure As Exception
    Private WithEvents Watch As New Windows.Forms.Timer With {.Interval = 50}

    Public Shared Sub Run(ByVal test As Action(Of FormRunner))
        Dim failure As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Using runner As New FormRunner
                                         Try
                                             test(runner)
                                         Catch ex As Exception
                                             failure = ex
                                         End Try
                                         If runner.Failure IsNot Nothing Then failure = runner.Failure
                                     End Using
                                 End Sub)
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        worker.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Private Sub New()
        Watch.Start()
    End Sub

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f As Form In New ArrayList(Application.OpenForms)
            If f.GetType().Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = Answer
            ElseIf OnDialog IsNot Nothing AndAlso f.Modal AndAlso f.Visible AndAlso Not Seen.Contains(f) Then
                Seen.Add(f)
                Try
                    OnDialog(f)
                Catch ex As Exception
                    Failure = ex
                    f.Close()
                End Try
            End If
        Next
    End Sub

    ''' <summary>Calls a protected member, as the control's own input would.</summary>
    Public Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As Object)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {args})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Watch.Dispose()
    End Sub
End Class
