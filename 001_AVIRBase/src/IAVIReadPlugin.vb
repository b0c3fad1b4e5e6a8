''' <summary>
''' Plugin contract that reports its kind; FileHandler is the only kind defined.
''' </summary>
Public Interface IAVIReadPlugin
    Function GetPluginType() As PluginType
    Enum PluginType
        FileHandler = 0
    End Enum
End Interface
