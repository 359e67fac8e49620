Imports System.Reflection

' Answers the message boxes that an action shows (under Mono a MessageBox is a form of its own)
' and hands back their texts; calls a non-public member.
Module Messages
    Function Answer(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In New ArrayList(Application.OpenForms)
                                       Dim text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text Is Nothing OrElse Not form.Visible Then Continue For
                                       texts.Add(text.GetValue(form))
                                       form.DialogResult = DialogResult.OK
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function

    Sub CallHidden(ByVal target As Object, ByVal method As String, ByVal arg As Object)
        Try
            target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {arg})
        Catch e As TargetInvocationException
            Throw e.InnerException
        End Try
    End Sub
End Module
