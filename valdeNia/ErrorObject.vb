''' <summary>
''' Holds one validation error found in imported data. ErrorObjects sets Index to the number in the
''' item's key: its 1-based position when it is added, or the next free number after a Remove.
''' </summary>
Public Class ErrorObject

    ' Local variable(s) to hold property value(s)
    Private nIndex As Double 'Local copy
    Private sCollectionLevel As String 'Local copy
    Private sPropertyName As String 'Local copy
    Private sPropertyValue As String 'Local copy
    Private sGridColumnName As String 'Local copy
    Private sErrorMessage As String 'Local copy
    Private sErrorType As String


    ' All Set/Get are the same
    Public Property Index() As Double
        Get
            Index = nIndex
        End Get
        Set(ByVal Value As Double)
            nIndex = Value
        End Set
    End Property
    ' All Set/Get are the same
    Public Property CollectionLevel() As String
        Get
            CollectionLevel = sCollectionLevel
        End Get
        Set(ByVal Value As String)
            sCollectionLevel = Value
        End Set
    End Property
    ' All Set/Get are the same
    Public Property PropertyName() As String
        Get
            PropertyName = sPropertyName
        End Get
        Set(ByVal Value As String)
            sPropertyName = Value
        End Set
    End Property

    ' All Set/Get are the same
    Public Property PropertyValue() As String
        Get
            PropertyValue = sPropertyValue
        End Get
        Set(ByVal Value As String)
            sPropertyValue = Value
        End Set
    End Property

    ' All Set/Get are the same
    Public Property GridColumnName() As String
        Get
            GridColumnName = sGridColumnName
        End Get
        Set(ByVal Value As String)
            sGridColumnName = Value
        End Set
    End Property

    ' All Set/Get are the same
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = sErrorMessage
        End Get
        Set(ByVal Value As String)
            sErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, ErrorType has no initial value anywhere.
    ''' </summary>
    Public Property ErrorType() As String
        Get
            Return sErrorType

        End Get
        Set(value As String)
            sErrorType = value
        End Set
    End Property


    Private Sub Class_Initialize_Renamed()
        ' Class initialization event
        sCollectionLevel = ""
        sPropertyName = ""
        sPropertyValue = ""
        sGridColumnName = ""
        sErrorMessage = ""


    End Sub
    ''' <summary>
    ''' Nothing runs here, so every string property reads Nothing until it is set, and Index reads
    ''' 0.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
