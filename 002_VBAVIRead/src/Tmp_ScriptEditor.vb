' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class ScriptEditor
    Inherits Form
End Class
