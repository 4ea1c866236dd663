Namespace GalvoLor
''' <summary>
''' One set of conditions under which an item applies. Blank strings, empty lists and NullDate mean
''' no restriction on that field.
''' </summary>
Public Class RecognitionLimitation

    ''' <summary>
    ''' Session, the default, checks the session time; Purchase checks the sale time; None skips all
    ''' time checks.
    ''' </summary>
    Public Enum LimitationTimeType
        Session = 0
        Purchase = 1
        None = 2
    End Enum

    Public Property RecognitionId() As String
        Get
            Return _RecognitionId
        End Get
        Set(ByVal value As String)
            _RecognitionId = value
        End Set
    End Property
    Private _RecognitionId As String = ""

    Public Property SequenceNumber() As Integer
        ' Get or set the sequence that limitations should be applied in.
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal value As Integer)
            _SequenceNumber = value
        End Set
    End Property
    Private _SequenceNumber As Integer = 0

    Public Property Site() As String
        Get
            Return _Site
        End Get
        Set(ByVal value As String)
            _Site = value
        End Set
    End Property
    Private _Site As String = ""

    ' Cinemas property is never empty.
    ' i.e. if the limitation message does not contain a cinemas list then the propery will be assigned
    '      an empty List(Of String).
    ' If the limitation message has a list of cinemas then those cinemas will be in the list.
    Public Property Cinemas() As List(Of String)
        Get
            Return _Cinemas
        End Get
        Set(ByVal value As List(Of String))
            _Cinemas = value
        End Set
    End Property
    ''' <summary>
    ''' Entries are compared exactly and case-sensitively with the operator code, so trimming by
    ''' DelimStringToList matters.
    ''' </summary>
    Private _Cinemas As New List(Of String)

    Public Property Movie() As String
        Get
            Return _Movie
        End Get
        Set(ByVal value As String)
            _Movie = value
        End Set
    End Property
    Private _Movie As String = ""

    ' Formats property is never empty.
    ' i.e. if the limitation message does not contain a formats list then the propery will be assigned
    '      an empty List(Of String).
    ' If the limitation message has a list of formats then those formats will be in the list.
    Public Property Formats() As List(Of String)
        Get
            Return _Formats
        End Get
        Set(ByVal value As List(Of String))
            _Formats = value
        End Set
    End Property
    ''' <summary>
    ''' Same exact, case-sensitive matching as Cinemas, against the format code.
    ''' </summary>
    Private _Formats As New List(Of String)

    Public Property TimeRange() As String
        ' Get or set the branded time range for this limitation.
        ' Blank if no such restriction on this limitation. You cannot have both a time limitation and a branded time range limitation.
        Get
            Return _TimeRange
        End Get
        Set(ByVal value As String)
            _TimeRange = value
        End Set
    End Property
    Private _TimeRange As String = ""

    Public Property TimeType() As LimitationTimeType
        Get
            Return _TimeType
        End Get
        Set(ByVal value As LimitationTimeType)
            _TimeType = value
        End Set
    End Property
    Private _TimeType As LimitationTimeType = LimitationTimeType.Session

    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            _DateFrom = value
        End Set
    End Property
    Private _DateFrom As Date = MsgReader.NullDate

    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            _DateTo = value
        End Set
    End Property
    Private _DateTo As Date = MsgReader.NullDate

    ''' <summary>
    ''' Splits on commas only, trims each part and drops blank ones; duplicates and order are kept.
    ''' " 2D, ,IMAX," gives "2D" and "IMAX". A Nothing argument throws NullReferenceException.
    ''' </summary>
    Public Function DelimStringToList(ByVal delimString As String) As List(Of String)
        'Function to build a list of values from a comma delimited string
        Dim splitArray As String()
        Dim returnList As List(Of String)
        Dim splitValue As String

        splitArray = delimString.Split(New Char() {","c})
        returnList = New List(Of String)

        For Each splitValue In splitArray
            If splitValue.Trim <> "" Then
                returnList.Add(splitValue.Trim)
            End If
        Next

        Return returnList

    End Function

End Class
End Namespace
