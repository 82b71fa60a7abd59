''' <summary>
''' Stores one line of the edited program as a Line string, a Code string and three integers:
''' ZeilenNr, Link and ZeilenEnde. Each property reads or writes its private field directly, with no
''' checks or side effects.
''' </summary>
Public Class clsLine
    ''' <summary>
    ''' The two string fields are Nothing until assigned, so callers must set them before using
    ''' string methods on them.
    ''' </summary>
    Private mLine As String
    Private mCode As String
    Private mZeilenNr As Integer
    ''' <summary>
    ''' The integer fields start at 0 until set.
    ''' </summary>
    Private mLink As Integer
    Private mZeilenEnde As Integer

    Public Property Line() As String
        Get
            Return Me.mLine
        End Get
        Set(value As String)
            Me.mLine = value
        End Set
    End Property
    Public Property Code() As String
        Get
            Return Me.mCode
        End Get
        Set(value As String)
            Me.mCode = value
        End Set
    End Property
    Public Property ZeilenNr() As Integer
        Get
            Return Me.mZeilenNr
        End Get
        Set(value As Integer)
            Me.mZeilenNr = value
        End Set
    End Property
    Public Property Link() As Integer
        Get
            Return Me.mLink
        End Get
        Set(value As Integer)
            Me.mLink = value
        End Set
    End Property
    Public Property ZeilenEnde() As Integer
        Get
            Return Me.mZeilenEnde
        End Get
        Set(value As Integer)
            Me.mZeilenEnde = value
        End Set
    End Property
End Class
