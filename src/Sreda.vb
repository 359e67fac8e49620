' The run-time layer of the Explorer program: the objects its windows are built from, the useful
' objects, the running project and the helpers its handlers call. Every object's Props is the
' object itself, read late-bound; paths are relative to the working folder, with backslashes.
' The media and audio objects (runMd, runA) are blank stand-ins: no media player control is here.

''' <summary>A window.</summary>
Public Class runF
    Inherits Form
    Public MainForm As String = "No", ForbidClose As String = "No"
    Private ikona As String = "Nothing"
    Private Shared vyhod As Boolean
    Public Event Created As EventHandler

    ''' <summary>Mono's Application.Exit, called again from a closing handler, would ask the windows
    ''' again without end, and asks those it has already disposed: as on .NET, the inner call
    ''' changes nothing, and a disposed window is not asked.</summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If IsDisposed Then Exit Sub
        If e.CloseReason = CloseReason.ApplicationExitCall Then
            If vyhod Then e.Cancel = True : Exit Sub
            vyhod = True
        End If
        Try
            MyBase.OnFormClosing(e)
        Finally
            If e.CloseReason = CloseReason.ApplicationExitCall Then vyhod = False
        End Try
    End Sub

    ''' <summary>Raises Created once the start has built the window.</summary>
    Public Sub Sozdat()
        RaiseEvent Created(Me, EventArgs.Empty)
    End Sub

    ''' <summary>The icon file's path, or "Nothing" for none.</summary>
    Public Shadows Property Icon As String
        Get
            Return ikona
        End Get
        Set(ByVal value As String)
            ikona = value
            If value = "Nothing" Then
                MyBase.Icon = Nothing
            Else
                Using potok As New IO.FileStream(Put(value), IO.FileMode.Open, IO.FileAccess.Read)
                    MyBase.Icon = New Drawing.Icon(potok)
                End Using
            End If
        End Set
    End Property
End Class

''' <summary>A value with no control; setting it raises ChangedValue.</summary>
Public Class runM
    Inherits ComponentModel.Component
    Private znachenie As Object = ""
    Public Event ChangedValue As EventHandler

    Public Property Value As Object
        Get
            Return znachenie
        End Get
        Set(ByVal value As Object)
            znachenie = value
            RaiseEvent ChangedValue(Me, EventArgs.Empty)
        End Set
    End Property
End Class

''' <summary>A text box; Allow holds the characters it takes, empty for every key.</summary>
Public Class runT
    Inherits TextBox
    Public Allow As String = ""
End Class

Public Class runLb : Inherits Label : End Class
Public Class runB : Inherits Button : End Class
Public Class runPb : Inherits PictureBox : End Class
Public Class runL : Inherits ListBox : End Class

Public Class runMd : Inherits Panel : End Class
Public Class runA : Inherits Panel : End Class

''' <summary>A web browser that keeps the last link its status text showed.</summary>
Public Class runW
    Inherits WebBrowser
    Public lastLink As String = ""
End Class

''' <summary>An open-file dialog.</summary>
Public Class runOD
    Inherits ComponentModel.Component
    Public Wascancel As String = "Yes", Filename As String = ""

    Public Sub Showdialog()
        Using dialog As New OpenFileDialog
            Wascancel = If(dialog.ShowDialog() = DialogResult.OK, "No", "Yes")
            Filename = dialog.FileName
        End Using
    End Sub
End Class

''' <summary>A table; its file holds a row a line, the cells split by tabs.</summary>
Public Class runTl
    Inherits DataGridView

    Public Sub New()
        AllowUserToAddRows = False
        SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub

    ''' <summary>A click focuses the table, as on .NET, so that its keys reach it; Mono's leaves
    ''' the focus where it was.</summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Focus()
        MyBase.OnMouseDown(e)
    End Sub

    Public Sub Opentable(ByVal fail As String)
        Rows.Clear()
        If Not IO.File.Exists(Put(fail)) Then Exit Sub
        For Each stroka In IO.File.ReadAllLines(Put(fail))
            Rowsadd(stroka.Split(ControlChars.Tab))
        Next
    End Sub

    Public Sub Savetable(ByVal fail As String)
        Dim stroki As New List(Of String)
        For Each ryad As DataGridViewRow In Rows
            stroki.Add(String.Join(ControlChars.Tab, ryad.Cells.Cast(Of DataGridViewCell).Select(Function(yacheika) Convert.ToString(yacheika.Value))))
        Next
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(Put(fail))))
        IO.File.WriteAllLines(Put(fail), stroki)
    End Sub

    Public Property Itemvalue(ByVal ryad As Integer, ByVal stolbec As Integer) As Object
        Get
            Return Rows(ryad).Cells(stolbec).Value
        End Get
        Set(ByVal value As Object)
            Rows(ryad).Cells(stolbec).Value = value
        End Set
    End Property

    ''' <summary>The selected row's index, -1 when none is.</summary>
    Public Shadows ReadOnly Property Selectedrows As Integer
        Get
            Return If(CurrentRow Is Nothing, -1, CurrentRow.Index)
        End Get
    End Property

    Public Sub Rowsadd(ByVal ParamArray znacheniya() As Object)
        ColumnCount = Math.Max(ColumnCount, znacheniya.Length)
        Rows.Add(znacheniya)
    End Sub

    Public Sub Rowsremove(ByVal ryad As Integer)
        Rows.RemoveAt(ryad)
    End Sub
End Class

''' <summary>A useful object: files and paths, messages and text encryption.</summary>
Public Class PoleznieObj
    Inherits ComponentModel.Component
    Public ReadOnly Imya As String

    Public Sub New(ByVal imya As String)
        Me.Imya = imya
    End Sub

    Public Function Existfile(ByVal fail As String) As String
        Return If(IO.File.Exists(Put(fail)), "Yes", "No")
    End Function

    Public Function Existpath(ByVal papka As String) As String
        Return If(IO.Directory.Exists(Put(papka)), "Yes", "No")
    End Function

    ''' <summary>The file's text, empty when there is no such file.</summary>
    Public Function Openfile(ByVal fail As String, ByVal kodirovka As String) As String
        If Not IO.File.Exists(Put(fail)) Then Return ""
        Return IO.File.ReadAllText(Put(fail), System.Text.Encoding.GetEncoding(kodirovka))
    End Function

    ''' <summary>Writes the text, making the file's folder; an empty path saves nothing.</summary>
    Public Sub Saveinfile(ByVal fail As String, ByVal tekst As String, ByVal kodirovka As String)
        If fail = "" Then Exit Sub
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(Put(fail))))
        IO.File.WriteAllText(Put(fail), tekst, System.Text.Encoding.GetEncoding(kodirovka))
    End Sub

    Public Sub Showmessage(ByVal tekst As String, ByVal knopki As String, ByVal znak As String, ByVal zagolovok As String)
        MessageBox.Show(tekst, zagolovok, [Enum].Parse(GetType(MessageBoxButtons), knopki, True),
                        If(LCase(znak) = "critical", MessageBoxIcon.Error, [Enum].Parse(GetType(MessageBoxIcon), znak, True)))
    End Sub

    ''' <summary>The text's UTF-8 bytes mixed with the key's, in base 64; Decrypttext undoes it.</summary>
    Public Function Encrypttext(ByVal tekst As String, ByVal kluch As String) As String
        Return Convert.ToBase64String(Smeshat(System.Text.Encoding.UTF8.GetBytes(tekst), kluch))
    End Function

    Public Function Decrypttext(ByVal tekst As String, ByVal kluch As String) As String
        Return System.Text.Encoding.UTF8.GetString(Smeshat(Convert.FromBase64String(tekst), kluch))
    End Function

    Private Shared Function Smeshat(ByVal baity() As Byte, ByVal kluch As String) As Byte()
        Dim k = System.Text.Encoding.UTF8.GetBytes(kluch)
        For i = 0 To baity.Length - 1
            baity(i) = baity(i) Xor k(i Mod k.Length)
        Next
        Return baity
    End Function
End Class

''' <summary>A record of a running event: its object, its arguments and its parameters.</summary>
Public Class PropertysSobyt
    Public Obj As Object, Args As EventArgs, Imya As String
    Public ParamyUp As New Dictionary(Of String, String)

    ''' <summary>The third argument is Nothing at every caller.</summary>
    Public Sub New(ByVal obj As Object, ByVal e As EventArgs, ByVal paramy As Object, ByVal imya As String)
        Me.Obj = obj
        Args = e
        Me.Imya = imya
        If TypeOf e Is KeyEventArgs Then ParamyUp(MyZnak & "KEY PRESSED") = CType(e, KeyEventArgs).KeyCode.ToString()
    End Sub

    ''' <summary>Ends the record.</summary>
    Public Sub Zavershit()
        ParamyUp.Clear()
    End Sub
End Class

''' <summary>The running project: its objects by unique name, and whether it is starting or closing.</summary>
Public Class Proekt
    Public isINITIALIZATED As Boolean = True, isCLOSING As Boolean
    Public Obekty As New Dictionary(Of String, ComponentModel.Component)

    Public Function GetObjFromUniqName(ByVal imya As String) As ComponentModel.Component
        Return Obekty(imya)
    End Function
End Class

Namespace My
    Public Module peremens
        Public RunProj As New Proekt, proj As Proekt = RunProj
    End Module
End Namespace

Partial Module CodeAlg
    Public Const MyZnak As String = "#"

    <Runtime.CompilerServices.Extension>
    Public Function Props(ByVal obj As ComponentModel.Component) As Object
        Return obj
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function MyObj(ByVal obj As ComponentModel.Component) As Object
        Return obj
    End Function

    ''' <summary>The path with the system's folder separator.</summary>
    Public Function Put(ByVal fail As String) As String
        Return fail.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>The UI word for a Russian one; another text comes back as it is. The callers' four
    ''' flags change nothing here.</summary>
    Public Function trans(ByVal slovo As String, ByVal ParamArray flagi() As Boolean) As String
        Return If(slovo = "Да", "Yes", slovo)
    End Function

    Public Function DaOrNet(ByVal tekst As Object) As Boolean
        Return UCase(tekst) = UCase(trans("Да", False, False, False, False))
    End Function

    Public Function returnBoolean(ByVal x As Object) As Boolean
        Return CBool(x)
    End Function

    Public Function toDouble(ByVal x As Object) As Double
        Return Val(x)
    End Function

    ''' <summary>True rejects the key: the box has a rule and the character is not in it.</summary>
    Public Function TextBoxAllow(ByVal sender As Object, ByVal e As KeyPressEventArgs) As Boolean
        Return sender.Allow <> "" AndAlso Not Char.IsControl(e.KeyChar) AndAlso InStr(sender.Allow, e.KeyChar) = 0
    End Function

    ''' <summary>Opens the last link in the same browser instead of a new window.</summary>
    Public Sub WebBrowser_NewWindowNado(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs)
        e.Cancel = True
        If sender.lastLink <> "" Then sender.Navigate(sender.lastLink)
    End Sub
End Module
