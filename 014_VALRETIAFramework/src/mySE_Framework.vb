Namespace VALRETIA.mySE_Framework

    ''' <summary>The captions a program sets for the Yes and No buttons of its message boxes.</summary>
    Public Module MsgBoxTexts
        Public NLS_MsgBox_Yes As String = "Yes"
        Public NLS_MsgBox_No As String = "No"
    End Module

End Namespace
