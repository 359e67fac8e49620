' Holds one shared instance per named element, grouped by a name prefix such as EXPLORER0, EDIT0,
' LIST0 or STORE0, all created by their initializers when the module is first accessed. Being
' module-level and declared WithEvents, every field can be reached from anywhere in the program,
' and its events can be handled by procedures with Handles clauses. Each field name joins the
' group prefix, an element name and a trailing 0, and a group's first field repeats the prefix.
Partial Module CodeAlg

    ''' <summary>
    ''' Fields of the same type, such as EXPLORER0Text10 and EXPLORER0Text20, are separate objects,
    ''' so state set on one does not appear on the other.
    ''' </summary>
    Public WithEvents EXPLORER0EXPLORER0 As New runF
Public WithEvents EXPLORER0FILE0 As New runM
Public WithEvents EXPLORER0Image10 As New runPb
Public WithEvents EXPLORER0Media10 As New runMd
Public WithEvents EXPLORER0Audio10 As New runA
Public WithEvents EXPLORER0Web_browser10 As New runW
Public WithEvents EXPLORER0Text10 As New runT
Public WithEvents EXPLORER0Text20 As New runT
Public WithEvents EXPLORER0Button10 As New runB
Public WithEvents EXPLORER0Open_dialog10 As New runOD
Public WithEvents EXPLORER0Button20 As New runB
Public WithEvents EXPLORER0Button30 As New runB
Public WithEvents EXPLORER0USER0 As New runM
Public WithEvents EXPLORER0HEALTH0 As New runM
Public WithEvents EXPLORER0ENERGY0 As New runM
Public WithEvents EXPLORER0SIZE0 As New runM
Public WithEvents EXPLORER0MONEY0 As New runM
Public WithEvents EXPLORER0Button40 As New runB
Public WithEvents EXPLORER0Label10 As New runLb
Public WithEvents EXPLORER0Label20 As New runLb
Public WithEvents EXPLORER0Text30 As New runT
Public WithEvents EXPLORER0PASSWORD0 As New runM
Public WithEvents EXPLORER0Button50 As New runB
Public WithEvents EXPLORER0Button60 As New runB
Public WithEvents EDIT0EDIT0 As New runF
Public WithEvents EDIT0Text10 As New runT
Public WithEvents EDIT0FILE0 As New runM
Public WithEvents ASCIIEDIT0ASCIIEDIT0 As New runF
Public WithEvents ASCIIEDIT0Text10 As New runT
Public WithEvents ASCIIEDIT0FILE0 As New runM
    ''' <summary>
    ''' Every declarator on a comma-separated line shares the single WithEvents modifier but gets
    ''' its own New instance.
    ''' </summary>
    Public WithEvents LIST0LIST0 As New runF, LIST0List_box10 As New runL, LIST0Text10 As New runT
Public WithEvents TABLE0TABLE0 As New runF, TABLE0Table10 As New runTl
Public WithEvents STORE0STORE0 As New runF, STORE0Table10 As New runTl, STORE0MONEY0 As New runM, STORE0Label10 As New runLb, STORE0Label20 As New runLb
Public WithEvents INVENTORY0INVENTORY0 As New runF, INVENTORY0Table10 As New runTl, INVENTORY0Label10 As New runLb, INVENTORY0Label20 As New runLb
Public WithEvents _Useful_objects0_Useful_objects0 As New runF
''' <summary>
''' Each constructor string is the field's element name with a leading underscore and spaces in
''' place of underscores, e.g. _Files_and_paths0 passes "_Files and paths".
''' </summary>
Public WithEvents _Useful_objects0_Screen0 As New PoleznieObj("_Screen")
Public WithEvents _Useful_objects0_Files_and_paths0 As New PoleznieObj("_Files and paths")
Public WithEvents _Useful_objects0_Interrupts0 As New PoleznieObj("_Interrupts")
Public WithEvents _Useful_objects0_System0 As New PoleznieObj("_System")
Public WithEvents _Useful_objects0_Registry0 As New PoleznieObj("_Registry")
Public WithEvents _Useful_objects0_Call_event0 As New PoleznieObj("_Call event")
Public WithEvents _Useful_objects0_Text0 As New PoleznieObj("_Text")
Public WithEvents _Useful_objects0_Show_messange0 As New PoleznieObj("_Show messange")
Public WithEvents _Useful_objects0_Date0 As New PoleznieObj("_Date")
Public WithEvents _Useful_objects0_Advanced_tools0 As New PoleznieObj("_Advanced tools")

End Module
