''' <summary>
''' One client's report delivery choices. The four output flags are independent, so any mix of
''' screen, print, file and e-mail, or none at all, can be set. Nothing here checks that an address
''' or file name exists for the chosen output.
''' </summary>
<System.Runtime.InteropServices.ProgId("ClientHandled_NET.ClientHandled")> Public Class ClientHandled
    ''' <summary>
    ''' Each private field backs one public property below, whose getter returns it by assigning to
    ''' the property name and whose setter stores the value unchanged, with no trimming or
    ''' validation.
    ''' </summary>
    Private sFile As String
    ''' <summary>
    ''' String fields hold Nothing until their property is set, so callers reading them from a fresh
    ''' instance must allow for that.
    ''' </summary>
    Private sClient As String
    Private sClientName As String
    Private sEmail As String
    ''' <summary>
    ''' Boolean fields start False, so a new instance has every output switched off.
    ''' </summary>
    Private bClientToScreen As Boolean
    Private bClientToPrint As Boolean
    Private bClientToFile As Boolean
    Private bClientToMail As Boolean
    ''' <summary>
    ''' Stored exactly as assigned and starting at zero; nothing here rounds it or checks a range.
    ''' </summary>
    Private nIndex As Double

    ' XNET 25.04.2013 Added
    Public Property ClientToMail() As Boolean
        Get
            ClientToMail = bClientToMail
        End Get
        Set(ByVal Value As Boolean)
            bClientToMail = Value
        End Set
    End Property

    Public Property Index() As Double
        Get
            Index = nIndex
        End Get
        Set(ByVal Value As Double)
            nIndex = Value
        End Set
    End Property

    Public Property ClientToFile() As Boolean
        Get
            ClientToFile = bClientToFile
        End Get
        Set(ByVal Value As Boolean)
            bClientToFile = Value
        End Set
    End Property

    Public Property ClientToPrint() As Boolean
        Get
            ClientToPrint = bClientToPrint
        End Get
        Set(ByVal Value As Boolean)

            bClientToPrint = Value
        End Set
    End Property

    Public Property ClientToScreen() As Boolean
        Get
            ClientToScreen = bClientToScreen
        End Get
        Set(ByVal Value As Boolean)
            bClientToScreen = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the address never changes ClientToMail, and the reverse also holds.
    ''' </summary>
    Public Property EMail() As String
        Get
            EMail = sEmail
        End Get
        Set(ByVal Value As String)
            sEmail = Value
        End Set
    End Property


    Public Property Client() As String
        Get
            Client = sClient
        End Get
        Set(ByVal Value As String)
            sClient = Value
        End Set
    End Property


    Public Property ClientName() As String
        Get
            ClientName = sClientName
        End Get
        Set(ByVal Value As String)
            sClientName = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting the file name never changes ClientToFile, and the reverse also holds.
    ''' </summary>
    Public Property File() As String
        Get
            File = sFile
        End Get
        Set(ByVal Value As String)
            sFile = Value
        End Set
    End Property

End Class
