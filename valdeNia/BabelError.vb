Option Compare Text
Option Strict Off
Option Explicit On

Imports WK_Error
Imports valdeNia.BabelFiles.FileType

Module BabelError

    ''' <summary>
    ''' These fields are overwritten on every call and keep only the last call's id and format.
    ''' </summary>
    Dim lId As Integer ' added 28.10.2020
    Dim sFormat As String ' added 14.10.2022

    Public Sub BabelImportError(ByRef eFormat As Object, ByRef sFilename As String, ByRef sRecord As String, ByRef sId As String, Optional ByRef sVariable1 As String = "", Optional ByRef sVariable2 As String = "", Optional ByRef sVariable3 As String = "", Optional ByRef iLineNo As Short = 0)
        'Raises errors happened when importing files
        'Variables eFormat = BabelFiles.
        '           .Filename = Filename
        '           .Record = String
        '           .Id = "8001"
        '           .Variable1 = String replace for '%1'
        '           .Variable2 = String replace for '%2'
        '           .Variable3 = String replace for '%3'
        '
        ' Fetch errormessage from LRS and raise error

        lId = CInt(Val(Left(sId, 5)))
        Dim sErrText As String

        ' The length check guards Substring(6). A five-character numeric prefix followed by "-"
        ' gets a "#" instead, so "80010-303" becomes "80010#303". Because sId is ByRef, the caller
        ' sees the rewritten id.
        If sId.Length > 6 Then
            If vb_Utils.vbIsNumeric(sId.Substring(0, 5), "") And sId.Substring(5, 1) = "-" Then
                sId = sId.Substring(0, 5) & "#" & sId.Substring(6)
            End If
        End If
        ' 16.03.2023 If the old i.e. 8001-303 instead of the
        ' new 8001#303 format is used, replace the "-" with "#"
        sFormat = GetEnumFileType(eFormat)

        ' An empty sVariable1 means no substitutions at all, even if later variables are set.
        If Len(sVariable1) = 0 Then
            sErrText = LRS(lId, Nothing, Nothing, Nothing)
        ElseIf Len(sVariable2) = 0 Then
            sErrText = LRS(lId, sVariable1, Nothing, Nothing)
        ElseIf Len(sVariable3) = 0 Then
            sErrText = LRS(lId, sVariable1, sVariable2, Nothing)
        Else
            ' Only two values are passed on, so "%3" is replaced here afterwards.
            sErrText = Replace(LRS(lId, sVariable1, sVariable2, Nothing), "%3", sVariable3, , , CompareMethod.Text)
        End If

        ' -2147221504 is vbObjectError. The id is added to it, so id 8001 raises number
        ' -2147213503. The line number is only added when iLineNo > 0.
        Err.Raise(-2147221504 + lId, , sId & ": " & LRS(64001, Nothing, Nothing, Nothing) & vbCrLf & sErrText & vbCr & LRS(64002, Nothing, Nothing, Nothing) & vbCrLf & sFormat & vbCr & LRS(64003, Nothing, Nothing, Nothing) & vbCrLf & sFilename & vbCr & IIf(iLineNo > 0, LRS(64005, Nothing, Nothing, Nothing) & vbTab & Str(iLineNo) & vbCr, "") & LRS(64004, Nothing, Nothing, Nothing) & vbCr & sRecord)

    End Sub
    ''' <summary>
    ''' Returns the message text instead of raising it. The text has no filename, line or record.
    ''' </summary>
    Public Function New_BabelImportError(ByRef eFormat As Object, ByRef sId As String, Optional ByRef sVariable1 As String = "", Optional ByRef sVariable2 As String = "", Optional ByRef sVariable3 As String = "", Optional ByRef iLineNo As Short = 0) As Object

        'Builds the text for errors happened when importing files
        'Variables eFormat = BabelFiles.
        '           .Id = "8001"
        '           .Variable1 = String replace for '%1'
        '           .Variable2 = String replace for '%2'
        '           .Variable3 = String replace for '%3'
        '
        ' Fetch errormessage from LRS and return it

        lId = CInt(Val(Left(sId, 5)))
        Dim sErrText As String

        If sId.Length > 6 Then
            If vb_Utils.vbIsNumeric(sId.Substring(0, 5), "") And sId.Substring(5, 1) = "-" Then
                sId = sId.Substring(0, 5) & "#" & sId.Substring(6)
            End If
        End If
        ' 16.03.2023 If the old i.e. 8001-303 instead of the
        ' new 8001#303 format is used, replace the "-" with "#"


        sFormat = GetEnumFileType(eFormat)

        If Len(sVariable1) = 0 Then
            sErrText = LRS(lId, Nothing, Nothing, Nothing)
        ElseIf Len(sVariable2) = 0 Then
            sErrText = LRS(lId, sVariable1, Nothing, Nothing)
        ElseIf Len(sVariable3) = 0 Then
            sErrText = LRS(lId, sVariable1, sVariable2, Nothing)
        Else
            sErrText = Replace(LRS(lId, sVariable1, sVariable2, Nothing), "%3", sVariable3, , , CompareMethod.Text)
        End If

        New_BabelImportError = sId & ": " & LRS(64001, Nothing, Nothing, Nothing) & vbCrLf & sErrText & vbCr & LRS(64002, Nothing, Nothing, Nothing) & vbCrLf & sFormat
    End Function

End Module
