' Result wrappers that pair a typed Result value with the failure details held in ResultBase: a
' caller-supplied FailMessage and an optional Exception. The constructors copy the exception's
' message and short type name into string properties. The fromResult constructors rebuild one
' result type as another, carrying the exception and fail message across but not the value. Each
' subclass's ToString writes its value and then the base failure text. ApplicationStatusBase
' builds on ObjectResult of itself to add a clock snapshot.
Option Strict On
Option Explicit On

Imports System.Globalization

Namespace Connections.Responses

    ''' <summary>
    ''' Holds only the failure side of a result. A default-constructed instance with nothing set
    ''' reports no failure, and its ToString returns an empty string.
    ''' </summary>
    Public MustInherit Class ResultBase

        ''' <summary>
        ''' Public field, not a property. ExceptionMessage and ExceptionTypeName are filled from it
        ''' only by the constructors, so assigning this field later leaves those two strings
        ''' unchanged.
        ''' </summary>
        Public Exception As Exception

        ''' <summary>
        ''' Follows the ShouldSerialize&lt;Name&gt; pattern, so serializers that honour it leave
        ''' Exception out while it is Nothing.
        ''' </summary>
        Public Function ShouldSerializeException() As Boolean
            Return Exception IsNot Nothing
        End Function

        Private _ExceptionMessage As String
        Public Property ExceptionMessage As String
            Get
                Return _ExceptionMessage
            End Get
            Set(value As String)
                _ExceptionMessage = value
            End Set
        End Property

        ''' <summary>
        ''' VB string comparison treats Nothing as empty, so &gt; "" is False for both Nothing and
        ''' "". It is True for any other text, even a single space.
        ''' </summary>
        Public Function ShouldSerializeExceptionMessage() As Boolean
            Return ExceptionMessage > ""
        End Function

        Private _FailMessage As String
        Public Property FailMessage As String
            Get
                Return _FailMessage
            End Get
            Set(value As String)
                _FailMessage = value
            End Set
        End Property

        Public Function ShouldSerializeFailMessage() As Boolean
            Return FailMessage > ""
        End Function

        Private _ExceptionTypeName As String
        Public Property ExceptionTypeName As String
            Get
                Return _ExceptionTypeName
            End Get
            Set(value As String)
                _ExceptionTypeName = value
            End Set
        End Property

        Public Function ShouldSerializeExceptionTypeName() As Boolean
            Return ExceptionTypeName > ""
        End Function

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The Exception reference and FailMessage are carried over from fromResult.
        ''' ExceptionMessage and ExceptionTypeName are re-derived from that Exception rather than
        ''' copied, so a message held without an Exception is lost. With fromResult Nothing, the ?.
        ''' operators leave every field Nothing.
        ''' </summary>
        Public Sub New(fromResult As ResultBase)
            Me.New(fromResult?.Exception)
            FailMessage = fromResult?.FailMessage
        End Sub

        ''' <summary>
        ''' The type name is the short name without namespace; for example, an
        ''' InvalidOperationException gives "InvalidOperationException". With ex Nothing, all three
        ''' fields stay Nothing.
        ''' </summary>
        Public Sub New(ex As Exception)
            Me.Exception = ex
            Me.ExceptionMessage = ex?.Message
            If ex IsNot Nothing Then ExceptionTypeName = ex?.GetType()?.Name
        End Sub

        ''' <summary>
        ''' VB requires the chained constructor call to come first, so FailMessage is assigned after
        ''' the exception fields.
        ''' </summary>
        Public Sub New(failMessage As String, ex As Exception)
            Me.New(ex)
            Me.FailMessage = failMessage
        End Sub

        ''' <summary>
        ''' Each non-empty part gets a leading space, so FailMessage "Not found" with
        ''' ExceptionMessage "Timeout" gives " Not found Timeout". Subclasses append this straight
        ''' after their value, and the leading space separates the two.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return If(FailMessage > "", " " & FailMessage, "") & If(ExceptionMessage > "", " " & ExceptionMessage, "")
        End Function

        ''' <summary>
        ''' Builds the same text as the base ToString but cannot be overridden, so it returns only
        ''' the failure text even on subclasses whose ToString prefixes a value.
        ''' </summary>
        Public Function FailOrExceptionMessage() As String
            Return If(FailMessage > "", " " & FailMessage, "") & If(ExceptionMessage > "", " " & ExceptionMessage, "")
        End Function

    End Class

    Public Class BooleanResult
        Inherits ResultBase

        Private Shared _trueResult As New BooleanResult(True)
        Private Shared _falseResult As New BooleanResult(False)

        ''' <summary>
        ''' Returns the single shared instance rather than a new object, so every caller holds the
        ''' same reference. ExceptionMessage, FailMessage and Result are reset first because an
        ''' earlier holder may have changed them.
        ''' </summary>
        Public Shared Function TrueResult() As BooleanResult
            _trueResult.ExceptionMessage = Nothing
            _trueResult.FailMessage = Nothing
            _trueResult.Result = True
            Return _trueResult
        End Function

        Public Shared Function FalseResult() As BooleanResult
            _falseResult.ExceptionMessage = Nothing
            _falseResult.FailMessage = Nothing
            _falseResult.Result = False
            Return _falseResult
        End Function

        Private _Result As Boolean
        Public Property Result As Boolean
            Get
                Return _Result
            End Get
            Set(value As Boolean)
                _Result = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        ''' <summary>
        ''' No base constructor is named, so the parameterless ResultBase constructor runs and all
        ''' failure fields stay Nothing.
        ''' </summary>
        Public Sub New(result As Boolean)
            Me.Result = result
        End Sub

        Public Sub New(result As Boolean, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(result As Boolean, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex)
        End Sub

        ''' <summary>
        ''' Invariant Boolean text is "True" or "False"; for example, False with FailMessage "No
        ''' access" gives "False No access".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}", Result.ToString(CultureInfo.InvariantCulture)) & MyBase.ToString()
        End Function

    End Class

    Public Class GuidResult
        Inherits ResultBase

        Private _Result As Guid
        Public Property Result As Guid
            Get
                Return _Result
            End Get
            Set(value As Guid)
                _Result = value
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing unless a caller assigns a list, because no constructor creates one.
        ''' </summary>
        Private _RelatedGuids As List(Of Guid)
        Public Property RelatedGuids As List(Of Guid)
            Get
                Return _RelatedGuids
            End Get
            Set(value As List(Of Guid))
                _RelatedGuids = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(result As Guid)
            Me.Result = result
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex)
        End Sub

        Public Sub New(result As Guid, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(result As Guid, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}", Result.ToString()) & MyBase.ToString()
        End Function

    End Class

    Public Class IntegerResult
        Inherits ResultBase

        Private _Result As Integer
        Public Property Result As Integer
            Get
                Return _Result
            End Get
            Set(value As Integer)
                _Result = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(result As Integer)
            Me.Result = result
        End Sub

        Public Sub New(result As Integer, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(result As Integer, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}", Result.ToString(CultureInfo.InvariantCulture)) & MyBase.ToString()
        End Function
    End Class

    Public Class DoubleResult
        Inherits ResultBase

        Private _Result As Double
        Public Property Result As Double
            Get
                Return _Result
            End Get
            Set(value As Double)
                _Result = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(result As Double)
            Me.Result = result
        End Sub

        Public Sub New(result As Double, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(result As Double, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Overrides Function ToString() As String
            ' Invariant culture always uses a period as the decimal separator, so 2.5 prints as
            ' "2.5" even where the locale writes "2,5".
            Return String.Format("{0}", Result.ToString(CultureInfo.InvariantCulture)) & MyBase.ToString()
        End Function
    End Class

    Public Class StringResult
        Inherits ResultBase

        Private _Result As String
        Public Property Result As String
            Get
                Return _Result
            End Get
            Set(value As String)
                _Result = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(result As String)
            Me.Result = result
        End Sub

        Public Sub New(result As String, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(result As String, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Overrides Function ToString() As String
            ' A Nothing Result prints as empty, leaving only the failure text with its leading
            ' space.
            Return String.Format("{0}", If(Result, "")) & MyBase.ToString()
        End Function
    End Class

    Public Class DateTimeResult
        Inherits ResultBase

        Private _Result As Date
        Public Property Result As Date
            Get
                Return _Result
            End Get
            Set(value As Date)
                _Result = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(result As Date)
            Me.Result = result
        End Sub

        Public Sub New(result As Date, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(result As Date, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex)
        End Sub

        Public Overrides Function ToString() As String
            ' Invariant culture fixes the month/day/year order and a 24-hour time, whatever the
            ' local settings.
            Return String.Format("{0}", Result.ToString(CultureInfo.InvariantCulture)) & MyBase.ToString()
        End Function
    End Class

    ''' <summary>
    ''' The value is private and exposed only as text through Result. For an enum, that text is the
    ''' member name, or the number when no member matches. Nothing constrains T to enums, so any
    ''' type's ToString is used.
    ''' </summary>
    Public Class EnumResult(Of T)
        Inherits ResultBase

        Private _Value As T
        Private Property Value As T
            Get
                Return _Value
            End Get
            Set(value As T)
                _Value = value
            End Set
        End Property

        Public ReadOnly Property Result As String
            Get
                Return Me.Value.ToString()
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(value As T)
            Me.Value = value
        End Sub

        Public Sub New(value As T, failMessage As String)
            Me.Value = value
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(value As T, ex As Exception)
            MyBase.New(ex)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}", Value.ToString()) & MyBase.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Carries only failure details, for operations with no return value; its ToString is the base
    ''' text alone.
    ''' </summary>
    Public Class VoidResult
        Inherits ResultBase

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(failMessage As String)
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex)
        End Sub

        Public Overrides Function ToString() As String
            Return MyBase.ToString()
        End Function
    End Class

    Public Class ObjectResult(Of T)
        Inherits ResultBase

        Private _Result As T
        Public Property Result As T
            Get
                Return _Result
            End Get
            Set(value As T)
                _Result = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(result As T)
            Me.Result = result
        End Sub

        Public Sub New(fromResult As ResultBase)
            MyBase.New(fromResult)
        End Sub

        Public Sub New(result As T, failMessage As String)
            Me.Result = result
            Me.FailMessage = failMessage
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex)
        End Sub

        Public Sub New(failMessage As String, ex As Exception)
            MyBase.New(failMessage, ex)
        End Sub

        Public Sub New(result As T, ex As Exception)
            MyBase.New(ex)
            Me.Result = result
        End Sub

        Public Overrides Function ToString() As String
            ' Unlike the other subclasses, the failure text is trimmed and joined with " : ".
            ' Result "abc" with FailMessage "Bad" gives "abc : Bad"; with no failure it gives
            ' "abc"; with Result Nothing it gives " : Bad".
            Dim failOrException As String = MyBase.ToString()
            ' CType to Object gives both If branches a common type. For a value-type T, the IsNot
            ' Nothing test is always True.
            Return String.Format("{0}", If(Result IsNot Nothing, CType(Result, Object), "")) & If(failOrException > "", " : " & failOrException.Trim, "")
        End Function
    End Class

    ''' <summary>
    ''' The self-referencing type argument makes the inherited Result property typed as
    ''' ApplicationStatusBase.
    ''' </summary>
    Public MustInherit Class ApplicationStatusBase
        Inherits ObjectResult(Of ApplicationStatusBase)

        Public Property LocalTime As DateTime
        Public Property UtcTime As DateTime

        ''' <summary>
        ''' The constructors do not call this, so LocalTime and UtcTime keep DateTime's default
        ''' value until it runs. The two clock reads are separate calls and can differ by the ticks
        ''' elapsed between them.
        ''' </summary>
        Public Sub InitialiseProperties()

            LocalTime = DateTime.Now
            UtcTime = DateTime.UtcNow

        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ex As Exception)
            MyBase.New(ex)
        End Sub

        Public Sub New(failMessage As String, ex As Exception)
            MyBase.New(failMessage, ex)
        End Sub

    End Class

End Namespace
