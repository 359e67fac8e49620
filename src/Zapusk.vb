' The Explorer program's start: it lays the windows and objects out from the view (Explorer.view),
' registers their unique names, raises each window's Created and runs the main window.
Public Module Zapusk
    Public Sub Main()
        Otkryt()
        Application.Run(RunProj.Obekty.Values.OfType(Of runF).First(Function(okno) DaOrNet(okno.MainForm)))
    End Sub

    ''' <summary>A view line is a unique name (window.object), then its bounds (left, top, width,
    ''' height) and its properties as name=value, split by "|". A field's name is the unique name
    ''' with "0" for the dot, "_" for a space and a "0" after it.</summary>
    Public Sub Otkryt()
        RunProj.isINITIALIZATED = True
        Using vid As New IO.StreamReader(GetType(Zapusk).Assembly.GetManifestResourceStream("Explorer.view"))
            Do Until vid.EndOfStream
                Dim chasti = vid.ReadLine().Split("|"c)
                Dim imya = chasti(0).Trim()
                If imya = "" OrElse imya.StartsWith("'") Then Continue Do
                Dim obj As Object = GetType(CodeAlg).GetProperty(imya.Replace(" ", "_").Replace(".", "0") & "0").GetValue(Nothing)
                RunProj.Obekty(imya) = obj
                If TypeOf obj Is Control AndAlso Not TypeOf obj Is Form Then
                    CType(RunProj.Obekty(imya.Split("."c)(0) & "." & imya.Split("."c)(0)), Control).Controls.Add(obj)
                End If
                If chasti.Length > 1 AndAlso chasti(1).Trim() <> "" Then
                    Dim r = chasti(1).Split(","c).Select(Function(chislo) CInt(chislo)).ToArray()
                    obj.Bounds = New Drawing.Rectangle(r(0), r(1), r(2), r(3))
                End If
                For Each svoistvo In chasti.Skip(2)
                    Dim i = svoistvo.IndexOf("="c)
                    CallByName(obj, svoistvo.Substring(0, i).Trim(), CallType.Let, svoistvo.Substring(i + 1).Trim())
                Next
            Loop
        End Using
        RunProj.isINITIALIZATED = False
        For Each okno In RunProj.Obekty.Values.OfType(Of runF).ToArray()
            okno.Sozdat()
        Next
    End Sub
End Module
