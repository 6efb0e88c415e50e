''' <summary>
''' InDebugMode is fixed at compile time from the DEBUG symbol, so its branches drop out of release
''' builds.
''' </summary>
Module DebugUtils
#If DEBUG Then
    Public Const InDebugMode As Boolean = True
#Else
    Public Const InDebugMode As Boolean = False
#End If

End Module
