''' <summary>
''' Exception that carries the item that could not be inserted, the index it was meant for, and a
''' message.
''' </summary>
Public Class ItemNotInsertedException
    Inherits ApplicationException

    Private mobjItem As Object
    Private mintIndex As Integer
    Private mstrMessage As String

    Public Sub New(ByVal item As Object, ByVal index As Integer, ByVal message As String)
        mobjItem = item
        mintIndex = index
        mstrMessage = message
    End Sub

    Public ReadOnly Property Index() As Integer
        Get
            Return mintIndex
        End Get
    End Property

    Public ReadOnly Property Item() As Object
        Get
            Return mobjItem
        End Get
    End Property

    ''' <summary>
    ''' The base constructor receives no message, so this override is what makes the supplied text
    ''' appear as Message.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return mstrMessage
        End Get
    End Property
End Class
