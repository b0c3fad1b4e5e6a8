Imports System

''' <summary>
''' Holds one base-index entry: an offset, a length and a frame number, written by RIFFindx as 16
''' bytes.
''' </summary>
Public Class IndxData

    ' one entry of the base index.

    Public baseOffset As Long
    Public length As Long
    Public frameNum As Integer

    Public Sub New(ByVal baseOffset As Long, ByVal length As Integer, ByVal frameNum As Integer)
        Me.baseOffset = baseOffset
        Me.length = length
        Me.frameNum = frameNum
    End Sub

End Class
