''' <summary>
''' Reperesnt any object that can show how long the process 
''' going to take, and able to tell if it is cancelled by the user.
''' </summary>
Public Interface IProgressionViewer
    ''' <summary>
    ''' Reset the process indicator to zero and begin afresh.
    ''' </summary>
    ''' <param name="title">The title to be display which shows what
    ''' the process is doing.</param>
    ''' <param name="theColor">The color line for the process indicator.</param>
    Sub resetPercentage(ByVal title As String, ByVal theColor As Color)
    ''' <summary>
    ''' Update the process indicator with current information.
    ''' </summary>
    ''' <param name="value">The current value of the length process.</param>
    ''' <param name="base">The last value of the length process.</param>
    Sub changePercentage(ByVal value As Long, ByVal base As Long)
    ''' <summary>
    ''' A variant of the <see cref="changePercentage">changePercentage</see>
    ''' when the value is known to be divisable by a billion.
    ''' Specially useful for large data file. Called the others
    ''' afterward.
    ''' </summary>
    ''' <param name="value">The current length value where the
    ''' maximal is to be divided by a billion.</param>
    Sub changePercentage(ByVal value As Long)
    ''' <summary>
    ''' Check if the user has cancelled the process.
    ''' </summary>
    ''' <returns>True if the user has canccelled the process,
    ''' false otherwise.</returns>
    Function isCancelled() As Boolean
    Function isShowing() As Boolean
    ''' <summary>
    ''' Closes the viewer after a whole job, as MultiAud.saveAll does after its last file.
    ''' resetPercentage starts each step.
    ''' </summary>
    Sub close()
End Interface
