Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a form test on a thread of its own and answers the message boxes that the form shows,
''' keeping their texts.
''' </summary>
Public Class FormRunner
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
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
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Watch.Dispose()
    End Sub
End Class
