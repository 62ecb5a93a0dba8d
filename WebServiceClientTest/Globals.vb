''' <summary>
''' Shows error text in an information message box; the Exception overload passes ex.ToString().
''' </summary>
Module Globals

    Public Sub SetErr(ByVal text As String)
        On Error Resume Next
        MsgBox(text, MsgBoxStyle.Information)
    End Sub

    Public Sub SetErr(ByVal ex As Exception)
        SetErr(ex.ToString())
    End Sub

End Module
