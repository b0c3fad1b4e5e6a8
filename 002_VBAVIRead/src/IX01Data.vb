Imports System

Public Class IX01Data

    ' this is data format.
    ' must use BinaryReader/BinaryWriter class.

    Public offset As Integer
    Public length As Integer

    Public Sub New(ByVal offset As Integer, ByVal length As Integer)
        Me.offset = offset
        Me.length = length
    End Sub

    Public Function getLength() As Integer
        ' get length which don't used over flag.
        Return length And &H7FFFFFFF
    End Function

    Public Function isKeyFrame() As Boolean
        ' if over flag is not set, it is key frame.
        Return length >= 0
    End Function

End Class
