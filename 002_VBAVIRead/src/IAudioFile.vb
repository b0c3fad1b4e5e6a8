''' <summary>
''' Represent a class that will contain audio data.
''' </summary>
Public Interface IAudioFile
    ''' <summary>
    ''' Get the number of audio stream in the file.
    ''' </summary>
    ''' <returns>The number of audio stream this audio file has</returns>
    Function getAudioStreamCount() As Integer
    ''' <summary>
    ''' Get the audio stream based on ths stream index number
    ''' </summary>
    ''' <param name="index">The audio stream to get</param>
    ''' <returns>The audio stream to get.</returns>
    Function getAudioStream(ByVal index As Integer) As AudioStream
End Interface
