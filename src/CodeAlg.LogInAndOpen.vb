Partial Module CodeAlg

    ''' <summary>
    ''' Handles the explorer window's file picking, login and account loading. Login checks the
    ''' typed name for characters invalid in file names, then looks for password.ini in that
    ''' account's folder. If the file exists, the typed password must match it; if not, any password
    ''' is accepted. Either success sets EXPLORER.USER, and the USER change handler loads stats and
    ''' inventory from the same folder. Setting EXPLORER.FILE drives the file handler, which shows a
    ''' picture in Image1 or any other file in the browser. Every handler returns at once during
    ''' initialization and brackets its work between a new PropertysSobyt and Zavershit.
    ''' </summary>
    Public Sub EXPLORER0Button10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0Button10.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim ss As New PropertysSobyt(EXPLORER0Button10.MyObj, e, Nothing, "Click")

        RunProj.GetObjFromUniqName("EXPLORER.Open dialog1").Props.Showdialog()
        ' The file name is copied only when Wascancel reads "No" in any letter case, so a
        ' cancelled dialog leaves Text2 and FILE unchanged.
        If returnBoolean(UCase(RunProj.GetObjFromUniqName("EXPLORER.Open dialog1").Props.Wascancel) = UCase("No")) Then
            RunProj.GetObjFromUniqName("EXPLORER.Text2").Props.Text = RunProj.GetObjFromUniqName("EXPLORER.Open dialog1").Props.Filename
            ' FILE is taken from Text2 rather than from Filename, so both always hold the same
            ' text.
            RunProj.GetObjFromUniqName("EXPLORER.FILE").Props.Value = RunProj.GetObjFromUniqName("EXPLORER.Text2").Props.Text
        End If

        ss.Zavershit()

    End Sub
    Public Sub EXPLORER0Button20_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0Button20.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim ss As New PropertysSobyt(EXPLORER0Button20.MyObj, e, Nothing, "Click")

        ' A name such as "a\b" or "x:y" contains an invalid file-name character and is refused
        ' before it is joined into an account path.
        If Not IsAccountName(RunProj.GetObjFromUniqName("EXPLORER.Text1").Props.Text) Then
            RunProj.GetObjFromUniqName("_Useful objects._Show messange").Props.Showmessage("Access denied", "ok", "critical", "Error")
        ElseIf returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existfile("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.Text1").Props.Text & ".jpg+\password.ini")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("EXPLORER.PASSWORD").Props.Value = RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.Text1").Props.Text & ".jpg+\password.ini", "ascii")
            ' Both sides go through UCase, so the comparison ignores case and "Secret" matches a
            ' stored "SECRET".
            If returnBoolean(UCase(RunProj.GetObjFromUniqName("EXPLORER.Text3").Props.Text) = UCase(RunProj.GetObjFromUniqName("EXPLORER.PASSWORD").Props.Value)) Then
                RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value = RunProj.GetObjFromUniqName("EXPLORER.Text1").Props.Text
            Else
                RunProj.GetObjFromUniqName("_Useful objects._Show messange").Props.Showmessage("Access denied", "ok", "critical", "Error")
            End If
        Else
            ' There is no password file here, so PASSWORD is cleared and the user is set whatever
            ' Text3 holds.
            RunProj.GetObjFromUniqName("EXPLORER.PASSWORD").Props.Value = ""
            RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value = RunProj.GetObjFromUniqName("EXPLORER.Text1").Props.Text
        End If

        ss.Zavershit()
    End Sub

    Public Sub EXPLORER0Button30_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0Button30.Click
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim ss As New PropertysSobyt(EXPLORER0Button30.MyObj, e, Nothing, "Click")

        RunProj.GetObjFromUniqName("EXPLORER.FILE").Props.Value = RunProj.GetObjFromUniqName("EXPLORER.Text2").Props.Text

        ss.Zavershit()
    End Sub

    Public Sub EXPLORER0USER0_Changedvalue(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0USER0.ChangedValue
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim ss As New PropertysSobyt(EXPLORER0USER0.MyObj, e, Nothing, "Changed value")

        ' The name is checked again because USER can change by other routes, and AndAlso skips
        ' Existpath for an invalid name. For the user "bob", the folder checked is
        ' Explorerpedia\Accounts\@bob.jpg+.
        If IsAccountName(RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value) AndAlso returnBoolean(UCase(RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Existpath("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+")) = UCase("Yes")) Then
            RunProj.GetObjFromUniqName("EXPLORER.EXPLORER").Props.Text = "@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & " - EXPLORER™ Player"
            ' Each stat is read as ascii from the same file name that Button40 writes it to, so a
            ' save followed by a load gives back the same values.
            RunProj.GetObjFromUniqName("EXPLORER.HEALTH").Props.Value = RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\health.ini", "ascii")
            RunProj.GetObjFromUniqName("EXPLORER.ENERGY").Props.Value = RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\energy.ini", "ascii")
            RunProj.GetObjFromUniqName("EXPLORER.SIZE").Props.Value = RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\size.ini", "ascii")
            RunProj.GetObjFromUniqName("EXPLORER.MONEY").Props.Value = RunProj.GetObjFromUniqName("_Useful objects._Files and paths").Props.Openfile("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\money.ini", "ascii")

            ' The inventory is read with Opentable, the counterpart of the Savetable call that
            ' writes inventory.tab.
            RunProj.GetObjFromUniqName("INVENTORY.Table1").Props.Opentable("Explorerpedia\Accounts\@" & RunProj.GetObjFromUniqName("EXPLORER.USER").Props.Value & ".jpg+\inventory.tab")

        Else
            RunProj.GetObjFromUniqName("_Useful objects._Show messange").Props.Showmessage("Account not found", "ok", "critical", "Error")

        End If


        ss.Zavershit()
    End Sub

    Public Sub EXPLORER0FILE0_Changedvalue(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0FILE0.ChangedValue
        If RunProj.isINITIALIZATED Then Exit Sub
        Dim ss As New PropertysSobyt(EXPLORER0FILE0.MyObj, e, Nothing, "Changed value")

        ' A picture is shown in Image1, any other file in Web browser1.
        If IsPicture(RunProj.GetObjFromUniqName("EXPLORER.FILE").Props.Value) Then
            ' The image control takes Put's result as it stands, while the browser below is given
            ' a full path.
            RunProj.GetObjFromUniqName("EXPLORER.Image1").Props.ImageLocation = Put(RunProj.GetObjFromUniqName("EXPLORER.FILE").Props.Value)
            RunProj.GetObjFromUniqName("EXPLORER.Image1").Props.Visible = True
            RunProj.GetObjFromUniqName("EXPLORER.Web browser1").Props.Visible = False
        Else
            ' GetFullPath resolves a relative result against the current directory before
            ' navigating.
            RunProj.GetObjFromUniqName("EXPLORER.Web browser1").Props.Navigate(IO.Path.GetFullPath(Put(RunProj.GetObjFromUniqName("EXPLORER.FILE").Props.Value)))
            RunProj.GetObjFromUniqName("EXPLORER.Web browser1").Props.Visible = True
            RunProj.GetObjFromUniqName("EXPLORER.Image1").Props.Visible = False
        End If

        ss.Zavershit()
    End Sub

    Private Function IsPicture(ByVal path As Object) As Boolean
        ' The extension is uppercased, so "photo.Jpg" matches ".JPG". A file with no extension
        ' gives an empty extension, matches nothing and opens in the browser.
        Return Array.IndexOf({".BMP", ".GIF", ".ICO", ".JPEG", ".JPG", ".PNG"}, UCase(IO.Path.GetExtension(Convert.ToString(path)))) >= 0
    End Function

    Private Function IsAccountName(ByVal name As Object) As Boolean
        Dim s As String = Convert.ToString(name)
        If s Is Nothing Then Return True
        ' The result is True when no invalid character is found, so an empty name also passes.
        Return s.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0
    End Function


End Module
