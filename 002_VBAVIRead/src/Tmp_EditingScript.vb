' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class EditingScript
    Inherits AVIScript
End Class
