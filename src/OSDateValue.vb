''' <summary>
''' Holds a date that starts as the current time, both at construction and on each Initialize call,
''' and reports IsInitial as True until a value is assigned through Value.
''' </summary>
Friend Class OSDateValue

    Private mValue As Date
    Private mIsInitial As Boolean

    Public Sub New()
        Initialize()
    End Sub

    Public Sub Initialize()
        mValue = System.DateTime.Now
        mIsInitial = True
    End Sub

    Public Property Value() As Date
        Get
            Return mValue
        End Get
        Set(ByVal Value As Date)
            mValue = Value
            mIsInitial = False
        End Set
    End Property

    Public ReadOnly Property IsInitial() As Boolean
        Get
            Return mIsInitial
        End Get
    End Property

End Class
