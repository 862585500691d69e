' Parses and formats date ranges typed as text. CreateFromString tries the closed-interval parser,
' then the open-interval parser, then a single date, and stores the result in two date values,
' where an end that is not set leaves the range open on that side. Each parser hands its pieces to
' ParseSingleDate, which converts with the current culture and turns any failure into
' OSSyntaxException, so bad text surfaces as that exception rather than as a False result.
' ToString writes the same three forms back, and IsEqual compares two selections through that
' text.
Option Strict On
Option Explicit On


''' <summary>
''' This class stores the date selection format: [from[ [- | <=> <= i | >= ]] [to]
''' </summary>
Friend Class OSDateSelection

#Region "Data Members and Property Accessors"
    ''' <summary>
    ''' An end whose IsInitial is true is treated by ToString as absent, which makes the range open
    ''' on that side.
    ''' </summary>
    Private mDateFrom As New OSDateValue
    Private mDateTo As New OSDateValue

    ReadOnly Property DateFrom() As OSDateValue
        Get
            Return mDateFrom
        End Get
    End Property

    ReadOnly Property DateTo() As OSDateValue
        Get
            Return mDateTo
        End Get
    End Property

#End Region

    Public Shared Function CreateFromString(ByVal piString As String) As OSDateSelection

        Dim vResult As New OSDateSelection
        Dim lDate1, lDate2 As Date
        Dim liIsTo As Boolean

        ' Trimming first makes blank text count as empty and puts a leading "<=" or ">=" at index
        ' 0, where ParseOpenInterval requires it.
        piString = piString.Trim

        If piString = "" Then
            ' Empty input is not an error; the selection comes back with neither end assigned.
            Return vResult
        End If

        With vResult
            Try
                ' The order matters. Text with one '-' or a spaced " - " is a closed interval;
                ' other hyphenated text, such as "<= 2024-01-31", goes on to the other parsers.
                If ParseClosedInterval(piString, lDate1, lDate2) Then
                    '--- Closed interval
                    .DateFrom.Value = lDate1
                    .DateTo.Value = lDate2
                ElseIf ParseOpenInterval(piString, lDate1, liIsTo) Then
                    '--- Open interval
                    If liIsTo Then
                        .DateTo.Value = lDate1
                    Else
                        .DateFrom.Value = lDate1
                    End If
                ElseIf ParseSingleDate(piString, lDate1) Then
                    '--- Single date
                    .DateFrom.Value = lDate1
                    ' A single date becomes a one-day range with equal ends, so ToString writes it
                    ' back as "d - d", not as the bare date.
                    .DateTo.Value = lDate1
                Else
                    Throw New OSSyntaxException
                End If
            Catch vE As OSSyntaxException
                Throw vE
            End Try
        End With
        Return vResult
    End Function

    ''' <summary>
    ''' Returns False when there is no '-', or several but no spaced " - ". A single '-' splits the
    ''' text. With several, the spaced " - " is the separator. For example,
    ''' "2024-01-01 - 2024-01-31" splits at 10 into "2024-01-01" and "2024-01-31".
    ''' </summary>
    Private Shared Function ParseClosedInterval(ByVal piString As String, ByRef poDateFrom As Date, ByRef poDateTo As Date) As Boolean

        Dim lposMinus As Integer
        Dim lsStringFrom, lsStringTo As String

        With piString
            lposMinus = .IndexOf("-"c)
            If lposMinus < 0 Then Return False
            ' A lone hyphen is taken as the separator even after "<=" or ">=": "<= 3-1" splits
            ' into "<= 3" and "1", and the first part then fails to parse. Spaces around it are
            ' optional, so "01.01.2024-31.01.2024" splits at index 10.
            If lposMinus = .LastIndexOf("-") Then
                lsStringFrom = piString.Substring(0, lposMinus).Trim
                lsStringTo = piString.Substring(lposMinus + 1).Trim
            Else
                lposMinus = .IndexOf(" - ")
                If lposMinus < 0 Then Return False
                lsStringFrom = piString.Substring(0, lposMinus).Trim
                ' Adding 3 skips the whole spaced separator, not just the hyphen.
                lsStringTo = piString.Substring(lposMinus + 3).Trim
            End If
        End With

        ' ParseSingleDate reports failure only by throwing, so no return value is checked; no
        ' order of the two dates is enforced here.
        Try
            ParseSingleDate(lsStringFrom, poDateFrom)
            ParseSingleDate(lsStringTo, poDateTo)
        Catch ex As Exception
            Throw New OSSyntaxException
        End Try

        Return True
    End Function

    Private Shared Function ParseOpenInterval(ByVal piString As String, ByRef poDate As Date, ByRef poDateIsTo As Boolean) As Boolean

        Dim lposLessEqual, lposGreaterEqual As Integer
        Dim lsString As String

        With piString
            ' "<=" is tested before ">=", and either operator anywhere but the very start is a
            ' syntax error rather than False, so text like "x <= y" never reaches ParseSingleDate.
            lposLessEqual = .IndexOf("<=")
            If lposLessEqual = 0 Then
                '--- Open interval (upper bound)
                lsString = piString.Substring(2).Trim
                Try
                    ParseSingleDate(lsString, poDate)
                Catch ex As Exception
                    Throw New OSSyntaxException
                End Try
                ' True tells CreateFromString to fill only DateTo, giving an upper bound.
                poDateIsTo = True
                Return True
            ElseIf lposLessEqual > 0 Then
                Throw New OSSyntaxException
            Else
                lposGreaterEqual = .IndexOf(">=")
                If lposGreaterEqual = 0 Then
                    '--- Open interval (lower bound)
                    lsString = piString.Substring(2).Trim
                    Try
                        ParseSingleDate(lsString, poDate)
                    Catch ex As Exception
                        Throw New OSSyntaxException
                    End Try
                    poDateIsTo = False
                    Return True
                ElseIf lposGreaterEqual > 0 Then
                    Throw New OSSyntaxException
                Else
                    ' False only when neither operator occurs at all, which lets CreateFromString
                    ' try a single date.
                    Return False
                End If
            End If
        End With
    End Function

    Private Shared Function ParseSingleDate(ByVal piString As String, ByRef poDate As Date) As Boolean

        Try
            ' Convert.ToDateTime reads the text with the current culture; a time part is kept in
            ' poDate, although ToString later drops it.
            poDate = Convert.ToDateTime(piString)
        Catch ex As Exception
            Throw New OSSyntaxException
        End Try
        ' The result is always True; failure shows only as OSSyntaxException.
        Return True

    End Function

    ''' <summary>
    ''' Produces the same forms the parser accepts, so the output can be read back under the same
    ''' culture; a range with only one end gets the "&gt;=" or "&lt;=" prefix.
    ''' </summary>
    Public Overrides Function ToString() As String

        If mDateFrom.IsInitial Then
            If mDateTo.IsInitial Then
                Return ""
            Else
                Return "<= " & SingleDateOutputString(mDateTo.Value)
            End If
        ElseIf mDateTo.IsInitial Then
            Return ">= " & SingleDateOutputString(mDateFrom.Value)
        Else
            Return SingleDateOutputString(mDateFrom.Value) & " - " & SingleDateOutputString(mDateTo.Value)
        End If

    End Function

    Public Function IsInitial() As Boolean
        Return mDateTo.IsInitial And mDateFrom.IsInitial
    End Function

    Default ReadOnly Property IsEqual(ByVal piOther As OSDateSelection) As Boolean
        Get
            If piOther Is Nothing Then Return False
            ' Selections match when their text matches, so ends that differ only in time of day
            ' compare equal, and a Nothing argument is unequal.
            Return Me.ToString() = piOther.ToString()
        End Get
    End Property

    Private Function SingleDateOutputString(ByVal piDate As Date) As String
        ' ToShortDateString follows the current culture's short pattern, the same culture
        ' Convert.ToDateTime reads with.
        Return piDate.ToShortDateString()
    End Function

End Class


''' <summary>
''' Xcpt
''' </summary>
Friend Class OSSyntaxException : Inherits Exception

End Class
