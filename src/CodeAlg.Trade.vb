' Double-clicking a row in either trading table moves that item between the inventory and the
' store, and moves its price between the two money fields. Each handler first checks that the
' payer can afford the price in column 1 of the selected row. If so, it adjusts both balances,
' appends the row to the other table and removes it from the source table. Objects are looked up
' by unique name on every access, so the two handlers share state only through those named
' objects.
Imports my.peremens
Partial Module CodeAlg

    Public Sub INVENTORY0Table10_Celldoubleclick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles INVENTORY0Table10.CellDoubleClick


        ' While the project reports it is still initializing, the handler returns before creating
        ' the event record, so nothing is traded.
        If RunProj.isINITIALIZATED Then Exit Sub '                    НЕ ТРОГАТЬ
        Dim EventInfo As New PropertysSobyt(INVENTORY0Table10.MyObj, e, Nothing, "Cell double click")
        ' Here the store is the payer. Example: with store money 50 and a selected price of 80, 50
        ' >= 80 is false, so only the error message is shown and no balance or table changes.
        If returnBoolean(toDouble(RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value) >= toDouble(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Selectedrows, 1))) Then
            RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value = toDouble(RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value) - toDouble(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Selectedrows, 1))
            RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value = toDouble(RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value) + toDouble(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Selectedrows, 1))
            ' The row is added to the store table before it is removed from the inventory, because
            ' both steps read the current selection. The third argument is the text of
            ' Config\addToInventory.ini, read as ascii.
            RunProj.GetObjFromUniqName("STORE.Table1").Props.Rowsadd(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Selectedrows, 0), RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Selectedrows, 1), RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Config\addToInventory.ini", "ascii"))
            RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Rowsremove(RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Selectedrows)
        Else
            RunProj.GetObjFromUniqName("_Useful objects._Show messange").Props.Showmessage("Store insufficient funds", "ok", "critical", "Error")
        End If
        ' This runs after either branch and closes out the event record created at the top of the
        ' handler.
        EventInfo.Zavershit()
    End Sub

    Public Sub STORE0Table10_Celldoubleclick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles STORE0Table10.CellDoubleClick
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim EventInfo As New PropertysSobyt(STORE0Table10.MyObj, e, Nothing, "Cell double click")
        ' The purchase mirrors the sale above: the player's money pays the store for the selected
        ' row, which moves from the store's table to the inventory's.
        If returnBoolean(toDouble(RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value) >= toDouble(RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 1))) Then
            RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value = toDouble(RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value) - toDouble(RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 1))
            RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value = toDouble(RunProj.GetObjFromUniqName("STORE.MONEY").Props.Value) + toDouble(RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 1))
            RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Rowsadd(RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 0), RunProj.GetObjFromUniqName("STORE.Table1").Props.Itemvalue(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows, 1), RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Config\addToInventory.ini", "ascii"))
            ' Removal comes last so the selected store row still holds the values copied into the
            ' inventory.
            RunProj.GetObjFromUniqName("STORE.Table1").Props.Rowsremove(RunProj.GetObjFromUniqName("STORE.Table1").Props.Selectedrows)
        Else
            RunProj.GetObjFromUniqName("_Useful objects._Show messange").Props.Showmessage("Insufficient funds", "ok", "critical", "Error")
        End If
        EventInfo.Zavershit()
    End Sub
End Module
