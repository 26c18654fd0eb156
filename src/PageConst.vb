''' <summary>
''' The form field that names the control which posted the page back.
''' </summary>
Public Module PageConst
    Public Const postEventSourceID As String = "__EVENTTARGET"
End Module
