Partial Module CodeAlg
#Region "List"
    ''' <summary>
    ''' Module fields are shared program-wide. WithEvents lets Handles clauses bind to whatever
    ''' object is assigned here; reassigning moves those handlers to the new object, and until
    ''' assignment the field is Nothing and raises nothing.
    ''' </summary>
    Public WithEvents LIST0List_box10 As runL
    Public WithEvents LIST0Text10 As runT
#End Region

#Region "Table"
    Public WithEvents TABLE0Table10 As runTl
#End Region

#Region "Store"
    Public WithEvents STORE0Table10 As runTl
    Public WithEvents STORE0MONEY0 As runM

    Public WithEvents STORE0Label10 As runLb
    Public WithEvents STORE0Label20 As runLb
#End Region

#Region "INVENTORY"
    Public WithEvents INVENTORY0Table10 As runTl

    Public WithEvents INVENTORY0Label10 As runLb
    Public WithEvents INVENTORY0Label20 As runLb
#End Region

#Region "акц Объекты и события"
#Region "Обьекта: Useful_objects"
#End Region
#End Region

End Module
