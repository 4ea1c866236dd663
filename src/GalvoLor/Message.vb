' Carries one message for display or print, together with flags saying whether it asks a question
' and what kind of reply it expects. The older properties use prefixed backing fields with
' explicit defaults, while the later ones are auto-properties, so an unset instance mixes empty
' strings and False with Nothing and zero. It only stores values; no member reads one property to
' decide another.
Imports System.Collections

Namespace GalvoLor
    Public Class Message
        ''' <summary>
        ''' Backing fields start as empty strings and False, so the older string properties return
        ''' "" rather than Nothing until set, and the flags read False.
        ''' </summary>
        Dim mstrMessageID As String = ""
        Dim mstrMessage As String = ""
        Dim mstrDisplayHTML As String = ""
        Dim mblnIsQuestion As Boolean = False
        Dim mblnResponseRequired As Boolean = False
        Dim mblnResponseDataRequired As Boolean = False
        Dim mstrResponseDataType As String = ""
        ''' <summary>
        ''' The option list is created with the object, so ResponseOptionList is never Nothing
        ''' unless a caller assigns Nothing; it is an untyped ArrayList, so items must be cast when
        ''' read.
        ''' </summary>
        Dim mlstResponseOptionList As New ArrayList
        Dim mblnIncludeOnPrint As Boolean = False
        Dim mblnPrintOnly As Boolean = False
        Dim mblnDisplayUnattended As Boolean = False

        Public Property MessageID() As String
            Get
                Return mstrMessageID
            End Get
            Set(ByVal Value As String)
                mstrMessageID = Value
            End Set
        End Property

        Public Property MessageText() As String
            Get
                Return mstrMessage
            End Get
            Set(ByVal Value As String)
                mstrMessage = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike MessageText, this auto-property has no initializer and reads Nothing until
        ''' assigned.
        ''' </summary>
        Public Property MessageTextAlt As String

        Public Property DisplayHTML() As String
            Get
                Return mstrDisplayHTML
            End Get
            Set(ByVal Value As String)
                mstrDisplayHTML = Value
            End Set
        End Property


        Public Property IsQuestion() As Boolean
            Get
                Return mblnIsQuestion
            End Get
            Set(ByVal Value As Boolean)
                mblnIsQuestion = Value
            End Set
        End Property

        Public Property ResponseRequired() As Boolean
            Get
                Return mblnResponseRequired
            End Get
            Set(ByVal Value As Boolean)
                mblnResponseRequired = Value
            End Set
        End Property

        Public Property ResponseDataRequired() As Boolean
            Get
                Return mblnResponseDataRequired
            End Get
            Set(ByVal Value As Boolean)
                mblnResponseDataRequired = Value
            End Set
        End Property

        Public Property ResponseDataType() As String
            Get
                Return mstrResponseDataType
            End Get
            Set(ByVal Value As String)
                mstrResponseDataType = Value
            End Set
        End Property

        Public Property ResponseOptionList() As ArrayList
            Get
                Return mlstResponseOptionList
            End Get
            Set(ByVal Value As ArrayList)
                ' The setter keeps the caller's list reference, so later changes to that list show
                ' through this property.
                mlstResponseOptionList = Value
            End Set
        End Property

        Public Property IncludeOnPrint() As Boolean
            Get
                Return mblnIncludeOnPrint
            End Get
            Set(ByVal Value As Boolean)
                mblnIncludeOnPrint = Value
            End Set
        End Property


        Public Property PrintOnly() As Boolean
            Get
                Return mblnPrintOnly
            End Get
            Set(ByVal Value As Boolean)
                mblnPrintOnly = Value
            End Set
        End Property


        Public Property DisplayUnattended() As Boolean
            Get
                Return mblnDisplayUnattended
            End Get
            Set(ByVal Value As Boolean)
                mblnDisplayUnattended = Value
            End Set
        End Property

        Public Property MessageSubject As String
        Public Property MessageSubjectAlt As String
        Public Property RecognitionId As Integer
        ''' <summary>
        ''' CreationDate is not nullable and reads DateTime.MinValue when never set, whereas
        ''' MessageReadDate uses Nothing for an unset value.
        ''' </summary>
        Public Property CreationDate As DateTime

        Public Property MessageReadDate As DateTime?

        Public Property MessageAction As String
        Public Property MessageActionArg As String

    End Class
End Namespace
