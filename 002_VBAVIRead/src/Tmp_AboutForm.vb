' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class AboutForm
    Inherits Form
End Class
