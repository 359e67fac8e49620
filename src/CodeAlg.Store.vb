' Handles two form events for the store screen: key presses on a table and changes to the money
' value. Each handler returns early while RunProj.isINITIALIZATED is set. Otherwise it wraps the
' event in a PropertysSobyt, acts on objects looked up by unique name, and calls Zavershit at the
' end.
Imports System.Windows.Forms

Partial Module CodeAlg

    Public Sub STORE0Table10_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles STORE0Table10.KeyDown
        If RunProj.isINITIALIZATED Then Return
        Dim ps As New PropertysSobyt(STORE0Table10.MyObj, e, Nothing, "Key down")
        ' UCase on both sides makes the key match case-insensitive. F2 shows the INVENTORY object.
        If returnBoolean(UCase(ps.ParamyUp.Item(MyZnak & "KEY PRESSED")) = UCase("f2")) Then
            RunProj.GetObjFromUniqName("INVENTORY.INVENTORY").Props.Show()
        ElseIf returnBoolean(UCase(ps.ParamyUp.Item(MyZnak & "KEY PRESSED")) = UCase("f3")) Then
            ' F3 and F4 overwrite column 2 of the selected row of STORE.Table1 in place. They pass
            ' its current value through Encrypttext or Decrypttext with the same "AF" argument.
            RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 2) = RunProj.GetObjFromUniqName("_Useful objects._Text").Props.Encrypttext(RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 2), "AF")
        ElseIf returnBoolean(UCase(ps.ParamyUp.Item(MyZnak & "KEY PRESSED")) = UCase("f4")) Then
            RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 2) = RunProj.GetObjFromUniqName("_Useful objects._Text").Props.Decrypttext(RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 2), "AF")
        End If
        ps.Zavershit()
    End Sub

    Public Sub STORE0MONEY0_Changedvalue(ByVal sender As Object, ByVal e As System.EventArgs) Handles STORE0MONEY0.ChangedValue
        If RunProj.isINITIALIZATED Then Return
        Dim ps As New PropertysSobyt(STORE0MONEY0.MyObj, e, Nothing, "Changed value")
        ' Both labels get the same text, so the two screens show one balance. For example, a Value
        ' of 50 gives "Store money: $50".
        RunProj.GetObjFromUniqName("STORE.Label1").Props.Text = "Store money: $" & RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value
        RunProj.GetObjFromUniqName("INVENTORY.Label1").Props.Text = "Store money: $" & RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value
        ps.Zavershit()
    End Sub
End Module
