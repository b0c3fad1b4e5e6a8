' For the IX## of standard index, only.
Public Interface IAVIStreamFrame
    Function getStreamNumber() As Int32
    Function isThisIndex(ByVal ix01 As IX01Data, ByVal baseOffset As Long) As Boolean
End Interface
