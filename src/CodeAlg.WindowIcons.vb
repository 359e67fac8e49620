' Assigns icons to seven windows when the EXPLORER0EXPLORER0 object raises its Created event. For
' each of EXPLORER, EDIT, ASCIIEDIT, LIST, TABLE, STORE and INVENTORY, it asks the "_Useful
' objects._Files and paths" object whether a matching .ico file under Explorerpedia\Icons exists.
' It then sets that window's Icon property to the path, or to the text "Nothing". A PropertysSobyt
' record is created before the checks and closed with Zavershit after them, so new steps belong
' between those two calls.
Partial Module CodeAlg

#Region "UsersObject"
    '----------------------------------------------
    '-----------------UsersObject------------------
    '----------------------------------------------

#Region "Events"
    '----------------------------------------------
    '-----------------Events-----------------------
    '----------------------------------------------

#Region "Creation"
    '------------------------------------
    '-----------Creation-----------------
    '------------------------------------
    Public Sub EXPLORER0EXPLORER0_Created(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0EXPLORER0.Created
        ' While RunProj.isINITIALIZATED is set, this handler does nothing, so icons are only
        ' assigned once the start has cleared it.
        If RunProj.isINITIALIZATED Then Exit Sub
        ' The record is built from the explorer's MyObj, the event args, Nothing as its third
        ' argument and the name "Created", before any icon changes.
        Dim Sobytie As New PropertysSobyt(EXPLORER0EXPLORER0.MyObj, e, Nothing, "Created")
        '-----------------Code executed "When" action occured (event raised)-----------------
        '----------Ispolnyaemiy code pri sleduyuzhem nastupivshem sobytii--------------
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\player.ico")) = UCase("Yes")) Then
            ' The Existfile answer is upper-cased and compared with "YES", so "yes", "Yes" and
            ' "YES" all count as found, while any other answer, such as "No", goes to the Else
            ' branch.
            RunProj.GetObjFromUniqName("EXPLORER.EXPLORER").Props.Icon = "Explorerpedia\Icons\player.ico"
        Else
            ' Icon receives the literal string "Nothing", not a null reference.
            RunProj.GetObjFromUniqName("EXPLORER.EXPLORER").Props.Icon = "Nothing"
        End If

        ' Each block repeats this pattern, with the icon path written twice, once in the check and
        ' once in the assignment, so renaming a file means editing both strings.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\editor.ico")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("EDIT.EDIT").Props.Icon = "Explorerpedia\Icons\editor.ico"
        Else
            RunProj.GetObjFromUniqName("EDIT.EDIT").Props.Icon = "Nothing"
        End If

        ' Only the Existfile answer is upper-cased, so the mixed-case path ASCIIEdit.ico is passed
        ' exactly as written.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\ASCIIEdit.ico")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("ASCIIEDIT.ASCIIEDIT").Props.Icon = "Explorerpedia\Icons\ASCIIEdit.ico"
        Else
            RunProj.GetObjFromUniqName("ASCIIEDIT.ASCIIEDIT").Props.Icon = "Nothing"
        End If

        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\list.ico")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("LIST.LIST").Props.Icon = "Explorerpedia\Icons\list.ico"
        Else
            RunProj.GetObjFromUniqName("LIST.LIST").Props.Icon = "Nothing"
        End If

        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\table.ico")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("TABLE.TABLE").Props.Icon = "Explorerpedia\Icons\table.ico"
        Else
            RunProj.GetObjFromUniqName("TABLE.TABLE").Props.Icon = "Nothing"
        End If

        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\store.ico")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("STORE.STORE").Props.Icon = "Explorerpedia\Icons\store.ico"
        Else
            RunProj.GetObjFromUniqName("STORE.STORE").Props.Icon = "Nothing"
        End If

        ' Every block looks its objects up again by unique name, and no reference is kept from one
        ' block to the next.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Icons\inventory.ico")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("INVENTORY.INVENTORY").Props.Icon = "Explorerpedia\Icons\inventory.ico"
        Else
            RunProj.GetObjFromUniqName("INVENTORY.INVENTORY").Props.Icon = "Nothing"
        End If
        '----------End of executed code------------------------------------------------------
        Sobytie.Zavershit()
    End Sub
#End Region

#End Region

#End Region
End Module
