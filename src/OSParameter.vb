''' <summary>
''' Holds a named parameter with a display text and a value whose type follows ValueType: StringVal
''' values are read as strings, any other type as an OSDateSelection. ValueIsInitial defines
''' emptiness for both kinds, and ValueAsString, DebugString and IsEqual all build on it. Instances
''' are read-only after construction.
''' </summary>
Public Class OSParameter

	Private mKey As String
	Private mText As String
	Private mValueType As OSSearchAttrType
	Private mValue As Object

   '''Constructor
   '''==========================================================
	Public Sub New(ByVal pKey As String, _
                  ByVal pText As String, _
                  ByVal pType As OSSearchAttrType)

		mKey = pKey
     mText = pText
     mValueType = pType

	End Sub

	Public Sub New(ByVal pKey As String, _
                  ByVal pText As String, _
                  ByVal pType As OSSearchAttrType, _
                  ByVal pValue As Object)

		mKey = pKey
     mText = pText
     mValue = pValue
     mValueType = pType

	End Sub

   '''Non-parameterized constructor is hidden
   '''==========================================================
	Private Sub New()

	End Sub

   '''Properties
   '''==========================================================
	Public ReadOnly Property Key() As String
		Get

       Return mKey

		End Get
	End Property

	Public ReadOnly Property Text() As String

		Get

       Return mText

		End Get

	End Property

	Public ReadOnly Property ValueType() As OSSearchAttrType

		Get

       Return mValueType

     End Get

	End Property

	Public ReadOnly Property Value() As Object

		Get

       Return mValue

		End Get

	End Property

   Public Overrides Function ToString() As String

     ' Shows the text when there is one, and falls back to the key.
     If Me.mText <> String.Empty Then
       Return mText
     Else
       Return mKey
     End If

   End Function

   Public Function DebugString() As String

		Return Me.mKey & " " & Me.ValueAsString()

	End Function

	Public Function ValueAsString() As String

		If ValueIsInitial() Then

       Return ""

     Else

       ' Every type other than StringVal is cast to OSDateSelection.
       If Me.mValueType = OSSearchAttrType.StringVal Then
         Return CStr(Me.Value)
       Else
         Return CType(Me.Value, OSDateSelection).ToString()
       End If

     End If

	End Function

	Public Function ValueIsInitial() As Boolean

     If Me.Value Is Nothing Then

       Return True

     Else

       ' A date value counts as initial exactly when OSDateSelection.IsInitial says so; other
       ' values are initial when they convert to an empty string.
       If Me.ValueType = OSSearchAttrType.DateVal Then

         If Not CType(Me.Value, OSDateSelection).IsInitial() Then
           Return False
         End If

         Return True

       End If


       If CStr(Me.Value) = "" Then
         Return True
       End If

     End If

     Return False

	End Function

   Public ReadOnly Property IsEqual(ByVal piOther As OSParameter) As Boolean

     Get

       If piOther Is Nothing Then Return False

       If Me.Key <> piOther.Key Then Return False

       If Me.Text <> piOther.Text Then Return False

       If Me.ValueType <> piOther.ValueType Then Return False

       ' Two initial values count as equal whatever they hold, once key, text and type match.
       If Me.ValueIsInitial() <> piOther.ValueIsInitial() Then Return False

       If Me.ValueIsInitial() Then Return True

       If Me.ValueType = OSSearchAttrType.StringVal Then
         If CStr(Me.Value) <> CStr(piOther.Value) Then Return False
         Return True
       End If

       With CType(Me.Value, OSDateSelection)

         If Not .IsEqual(CType(piOther.Value, OSDateSelection)) Then Return False

       End With

       Return True

     End Get

   End Property

End Class
