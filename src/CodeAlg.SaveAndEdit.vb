' Event handlers tie the explorer, store, inventory and two text-editor forms together through
' objects looked up by unique name on peremens.RunProj. Each handler returns at once while
' isINITIALIZATED is true. Otherwise it opens a PropertysSobyt for its control before doing any
' work and calls Zavershit after the work. The save button writes the player's stats and inventory
' into a per-user account folder. Two other buttons pass a path to the UTF-8 or ascii editor: a
' change to that editor's FILE value shows the form and loads the file, and closing the form
' writes the text back to the same path in the same encoding.
Partial Module CodeAlg

    Public Sub EXPLORER0MONEY0_Changedvalue(sender As Object, e As EventArgs) Handles EXPLORER0MONEY0.ChangedValue
        ' The early exit comes before psob is created, so Zavershit has nothing to close on this
        ' path.
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(EXPLORER0MONEY0.MyObj, e, Nothing, "Changed value")
        ' Both the store and inventory labels get the same text, read from EXPLORER.MONEY rather
        ' than from the sender. For example, a value of 150 gives "Your money: $150".
        peremens.RunProj.GetObjFromUniqName("STORE.Label2").Props.Text = "Your money: $" & peremens.RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value
        peremens.RunProj.GetObjFromUniqName("INVENTORY.Label2").Props.Text = "Your money: $" & peremens.RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value
        psob.Zavershit()
    End Sub
    Public Sub EXPLORER0Button40_Click(sender As Object, e As EventArgs) Handles EXPLORER0Button40.Click
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(EXPLORER0Button40.MyObj, e, Nothing, "Click")
        ' The folder name comes from EXPLORER.USER. For example, a user value of bob gives
        ' "Explorerpedia\Accounts\@bob.jpg+\health.ini". The four stat files differ only in file
        ' name and source object, and all are written as ascii.
        peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Saveinfile("Explorerpedia\Accounts\@" & peremens.RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\health.ini", peremens.RunProj.GetObjFromUniqName("EXPLORER.HEALTH").Props.Value, "ascii")
        peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Saveinfile("Explorerpedia\Accounts\@" & peremens.RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\energy.ini", peremens.RunProj.GetObjFromUniqName("EXPLORER.ENERGY").Props.Value, "ascii")
        peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Saveinfile("Explorerpedia\Accounts\@" & peremens.RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\size.ini", peremens.RunProj.GetObjFromUniqName("EXPLORER.SIZE").Props.Value, "ascii")
        peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Saveinfile("Explorerpedia\Accounts\@" & peremens.RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\money.ini", peremens.RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value, "ascii")
        ' The inventory table goes into the same account folder through Savetable, which takes no
        ' encoding argument.
        peremens.RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Savetable("Explorerpedia\Accounts\@" & peremens.RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\inventory.tab")
        psob.Zavershit()
    End Sub
    Public Sub EXPLORER0Button50_Click(sender As Object, e As EventArgs) Handles EXPLORER0Button50.Click
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(EXPLORER0Button50.MyObj, e, Nothing, "Click")
        ' Only the path is stored here. Showing the editor and loading the file happen in the FILE
        ' ChangedValue handler below.
        peremens.RunProj.GetObjFromUniqName("EDIT.FILE").Props.Value = peremens.RunProj.GetObjFromUniqName("EXPLORER.Text2").Props.Text
        psob.Zavershit()
    End Sub
    Public Sub EXPLORER0Button60_Click(sender As Object, e As EventArgs) Handles EXPLORER0Button60.Click
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(EXPLORER0Button60.MyObj, e, Nothing, "Click")
        ' This is the same hand-off as the previous button, with the same Text2 path, but it goes
        ' to the ascii editor.
        peremens.RunProj.GetObjFromUniqName("ASCIIEDIT.FILE").Props.Value = peremens.RunProj.GetObjFromUniqName("EXPLORER.Text2").Props.Text
        psob.Zavershit()
    End Sub
    Public Sub EDIT0EDIT0_Formclosing(sender As Object, e As FormClosingEventArgs) Handles EDIT0EDIT0.FormClosing
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(EDIT0EDIT0.MyObj, e, Nothing, "Form closing")
        ' The text is saved to the path still held in EDIT.FILE, using UTF-8 to match the encoding
        ' its load used.
        peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Saveinfile(peremens.RunProj.GetObjFromUniqName("EDIT.FILE").Props.Value, peremens.RunProj.GetObjFromUniqName("EDIT.Text1").Props.Text, "UTF-8")
        psob.Zavershit()
    End Sub
    Public Sub EDIT0FILE0_Changedvalue(sender As Object, e As EventArgs) Handles EDIT0FILE0.ChangedValue
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(EDIT0FILE0.MyObj, e, Nothing, "Changed value")
        ' The form is shown before the file is read, so the text is placed into an editor that is
        ' already visible.
        peremens.RunProj.GetObjFromUniqName("EDIT.EDIT").Props.Show()
        peremens.RunProj.GetObjFromUniqName("EDIT.Text1").Props.Text = peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile(peremens.RunProj.GetObjFromUniqName("EDIT.FILE").Props.Value, "UTF-8")
        psob.Zavershit()
    End Sub
    Public Sub ASCIIEDIT0ASCIIEDIT0_Formclosing(sender As Object, e As FormClosingEventArgs) Handles ASCIIEDIT0ASCIIEDIT0.FormClosing
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(ASCIIEDIT0ASCIIEDIT0.MyObj, e, Nothing, "Form closing")
        ' This is the ascii counterpart of the UTF-8 save. It writes to the path in
        ' ASCIIEDIT.FILE.
        peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Saveinfile(peremens.RunProj.GetObjFromUniqName("ASCIIEDIT.FILE").Props.Value, peremens.RunProj.GetObjFromUniqName("ASCIIEDIT.Text1").Props.Text, "ascii")
        psob.Zavershit()
    End Sub
    ''' <summary>
    ''' Like the UTF-8 handler, this one shows the editor first, then loads the text as ascii.
    ''' </summary>
    Public Sub ASCIIEDIT0FILE0_Changedvalue(sender As Object, e As EventArgs) Handles ASCIIEDIT0FILE0.ChangedValue
        If peremens.RunProj.isINITIALIZATED Then Exit Sub
        Dim psob As New PropertysSobyt(ASCIIEDIT0FILE0.MyObj, e, Nothing, "Changed value")
        peremens.RunProj.GetObjFromUniqName("ASCIIEDIT.ASCIIEDIT").Props.Show()
        ' The loaded contents replace whatever ASCIIEDIT.Text1 held before.
        peremens.RunProj.GetObjFromUniqName("ASCIIEDIT.Text1").Props.Text = peremens.RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile(peremens.RunProj.GetObjFromUniqName("ASCIIEDIT.FILE").Props.Value, "ascii")
        psob.Zavershit()
    End Sub
End Module
