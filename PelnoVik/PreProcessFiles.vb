Public Class PreProcessFiles

    Dim sFileName As String
    Dim fFormatExpected As valdeNia.BabelFiles.FileType
    Dim frmPre As frmPreProcess

    Public Property FormatExpected() As valdeNia.BabelFiles.FileType
        Get
            FormatExpected = fFormatExpected
        End Get
        Set(ByVal Value As valdeNia.BabelFiles.FileType)
            fFormatExpected = Value
        End Set
    End Property
    Public Property FileName() As String

        Get
            FileName = sFileName
        End Get
        Set(ByVal Value As String)
            sFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' FileName must be set first. A new frmPreProcess is created on each call and shown modally,
    ''' so this blocks until the user closes it.
    ''' </summary>
    Public Sub Analyze()
        'Analyze and display to the user how the file is defined. The user can change/overridr the values if he deems them to be wrong
        frmPre = New frmPreProcess
        frmPre.FileName = sFileName
        frmPre.ShowDialog()
        frmPre.Dispose()

    End Sub

End Class
