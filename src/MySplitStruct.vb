''' <summary>
''' Holds three parallel arrays, splity, texty and indexy, and each constructor fills them
''' differently. The Boolean one ignores its flag and sets indexy to {0}. The single-string one
''' wraps the text and sets splity(0) to "0" and indexy(0) to 0.
''' </summary>
Public Structure MySplitStruct
    Public splity() As String
    Public texty() As String
    Public indexy() As Integer
    Public Sub New(ByVal splits() As String, ByVal texts() As String)
        splity = splits
        texty = texts
    End Sub
    Public Sub New(ByVal nennuzhnaya_peremennaya As Boolean, ByVal ParamArray texts() As String)
        texty = texts
        ReDim indexy(0)
        indexy(0) = 0
    End Sub
    Public Sub New(ByVal splits() As String, ByVal texts() As String, ByVal indexs() As Integer)
        splity = splits
        texty = texts
        indexy = indexs
    End Sub
    Public Sub New(ByVal texts As String)
        ReDim splity(0)
        splity(0) = 0
        ReDim texty(0)
        texty(0) = texts
        ReDim indexy(0)
        indexy(0) = 0
    End Sub
End Structure
