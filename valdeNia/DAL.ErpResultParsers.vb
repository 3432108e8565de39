Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Net.Http
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports Scripting

Partial Public Class DAL

    ''' <summary>
    ''' Used here as the start offset for IndexOf, so a marker in the first 10 characters is
    ''' ignored. The remaining text always begins with a marker at 0, and starting past it finds the
    ''' next record instead.
    ''' </summary>
#Region "Import functions"
    Friend Function ZENRITEC_ParseManually(sResult As String) As String()
        Dim sTemp As String
        Dim sAns As String = ""
        Dim sChar As Object = """"
        Dim asJson() As String
        Dim iIndex As Integer = -1

        sTemp = sResult

        If sTemp.Length >= constBBRET_Address2 AndAlso sTemp.IndexOf("{" & sChar & "name" & sChar & ":", constBBRET_Address2) > 1 Then 'Found at least one BET 
            'The creditor name is now usually added to the same line as the account number, like under;
            '{"name":"16828105580GL-MUNTLIGEFORSKUD-Refundering af medari {","value":{"value":"01-10-2019","type":"Date"},"type":"Record"},{"name":"","value":{"value":"0.00","type":"Text"},"type":"Record"},
            '= Account no and text - Separated by GL-... where the account is the start to GL-...
            sTemp = Mid(sTemp, sTemp.IndexOf("{" & sChar & "name" & sChar & ":") + 1)

            Do While True
                If sTemp.IndexOf("{" & sChar & "name" & sChar & ":", constBBRET_Address2) < 1 Then 'No further start of a record, this is the last one
                    sAns = sTemp
                    sTemp = ""
                Else
                    'Extract the record up to the start of the next one
                    sAns = Left(sTemp, sTemp.IndexOf("{" & sChar & "name" & sChar & ":", constBBRET_Address2))
                    ' IndexOf is 0-based and Mid is 1-based, so adding 1 makes the remaining text
                    ' start exactly on the next marker, keeping its opening brace.
                    sTemp = Mid(sTemp, sTemp.IndexOf("{" & sChar & "name" & sChar & ":", constBBRET_Address2) + 1)
                End If

                iIndex += 1
                ' The array grows by one element per record. Both branches give the same size on
                ' the first pass, since iIndex is then 0.
                If asJson Is Nothing Then
                    ReDim Preserve asJson(0)
                Else
                    ReDim Preserve asJson(iIndex)
                End If
                asJson(iIndex) = sAns

                If sTemp = "" Then 'Finished when the last record is extracted
                    Exit Do
                End If
            Loop

        End If

        ' Nothing when no marker was found at offset 10 or later, otherwise one entry per record
        ' in input order.
        ZENRITEC_ParseManually = asJson

    End Function
    ''' <summary>
    ''' Expects sFieldName followed by a quote in sRecord. The first match wins, including a key
    ''' that merely ends in sFieldName. The step skips the name, its closing quote and the colon
    ''' (Length + 2), drops all quotes and appends a comma so the last field also ends on one. For
    ''' {"name":"ABC","value":... and "name" the result is ABC. A value containing a comma is cut at
    ''' that comma.
    ''' </summary>
    Friend Function ZENRITEC_ExtractFieldInfo(sRecord As String, sFieldName As String) As String
        Dim sTemp As String = ""

        'First Extract the entire field
        sTemp = sRecord.Substring(sRecord.IndexOf(sFieldName & Chr(34)) + sFieldName.Length + 2).Replace(Chr(34), "") & ","

        'Extract the value only
        ZENRITEC_ExtractFieldInfo = Left(sTemp, sTemp.IndexOf(",")).Replace("}", "").Replace(",", "").Replace("]", "")
        ' Under Option Compare Text this comparison ignores case, so NULL and Null also become an
        ' empty string.
        If ZENRITEC_ExtractFieldInfo = "null" Then
            ZENRITEC_ExtractFieldInfo = ""
        End If

    End Function
    Friend Function Syvoza_ParseManually(sResult As String) As String()
        Dim sTemp As String
        Dim sAns As String = ""
        Dim sChar As Object = """"
        Dim asJson() As String
        Dim iIndex As Integer = -1

        ' String.IndexOf and Contains are case-sensitive whatever Option Compare is set to, so
        ' "Name" here does not match the "name" searched in ZENRITEC_ParseManually.
        sTemp = sResult

        'sTemp keeps the result while sAns holds the isolated records
        If sTemp.IndexOf("{" & sChar & "Name" & sChar & ":", constBBRET_Address2) > 1 Then 'Found more than one BET
            sTemp = Mid(sTemp, sTemp.IndexOf("{" & sChar & "Name" & sChar & ":") + 1)

            Do While True
                If sTemp.IndexOf("{" & sChar & "Name" & sChar & ":", constBBRET_Address2) < 1 Then 'No further start of a record, this is the last one
                    sAns = sTemp
                    sTemp = ""
                Else
                    'Extract the record up to the start of the next one
                    sAns = Left(sTemp, sTemp.IndexOf("{" & sChar & "Name" & sChar & ":", constBBRET_Address2))
                    sTemp = Mid(sTemp, sTemp.IndexOf("{" & sChar & "Name" & sChar & ":", constBBRET_Address2) + 1)
                End If

                iIndex += 1
                If asJson Is Nothing Then
                    ReDim Preserve asJson(0)
                Else
                    ReDim Preserve asJson(iIndex)
                End If
                asJson(iIndex) = sAns

                If sTemp = "" Then 'Finished when the last record is extracted
                    Exit Do
                End If
            Loop

        End If

        Syvoza_ParseManually = asJson

    End Function
    Friend Function Syvoza_ParseManuallyCustomer(sResult As String) As String()
        Dim sTemp As String
        Dim sAns As String = ""
        Dim sChar As Object = """"
        Dim asJson() As String
        Dim iIndex As Integer = -1

        'Customer name
        '{"Key":"BBRET_CustomerName","Value":[{"Value":"Customer"}]},
        sTemp = sResult
        'sTemp keeps the result while sAns holds the isolated records

        If sTemp.Contains("," & sChar & "value" & sChar & ":[]}") Then 'Found  no customer name
            ' Leaves iIndex at -1, so an empty value list returns Nothing.
            iIndex = iIndex
        Else
            ' The pattern ,"value":[ is 10 characters, and Mid is 1-based, so IndexOf + 12 starts
            ' one character past it and skips the { of the first entry. For
            ' ,"value":[{"Value":"A"},{"Value":"B"}]} found at index 0, Mid starts at position 12,
            ' on "Value".
            sTemp = Mid(sTemp, sTemp.IndexOf("," & sChar & "value" & sChar & ":[") + 12)

            Do While True
                If sTemp.IndexOf(sChar & "},{" & sChar, constBBRET_Address2) < 1 Then 'No further start of a record
                    'Extract the last record
                    sAns = sTemp
                    sTemp = ""
                Else
                    sAns = Left(sTemp, sTemp.IndexOf(sChar & "},{" & sChar, constBBRET_Address2))
                    ' The separator "},{" with its two quotes is 5 characters. Mid at IndexOf + 5
                    ' keeps its last quote, so the next record starts on its key's opening quote.
                    ' The example above splits into "Value":"A and "Value":"B"}]}.
                    sTemp = Mid(sTemp, sTemp.IndexOf(sChar & "},{" & sChar, constBBRET_Address2) + 5)
                End If

                iIndex += 1
                If asJson Is Nothing Then
                    ReDim Preserve asJson(0)
                Else
                    ReDim Preserve asJson(iIndex)
                End If
                asJson(iIndex) = sAns

                If vb_Utils.EmptyString(sTemp) Then
                    Exit Do
                End If

            Loop
        End If

        Syvoza_ParseManuallyCustomer = asJson

    End Function
    ''' <summary>
    ''' Same extraction as ZENRITEC_ExtractFieldInfo, but a JSON null comes back as the text null.
    ''' </summary>
    Friend Function Syvoza_ExtractFieldInfo(sRecord As String, sFieldName As String) As String

        'First Extract the entire field
        Dim sTemp As String = ""
        sTemp = sRecord.Substring(sRecord.IndexOf(sFieldName & Chr(34)) + sFieldName.Length + 2).Replace(Chr(34), "") & ","

        'Extract the value only
        Syvoza_ExtractFieldInfo = Left(sTemp, sTemp.IndexOf(",")).Replace("}", "").Replace(",", "").Replace("]", "")

    End Function
    Friend Function GARRALIX_ParseManually(sResult As String) As String()
        Dim sTemp As String
        Dim sAns As String = ""
        Dim sChar As Object = """"
        Dim asJson() As String
        Dim iIndex As Integer = -1

        sTemp = sResult

        If sTemp.Length >= constBBRET_Address2 AndAlso sTemp.IndexOf("{" & sChar & "BBRET_MyField" & sChar & ":", constBBRET_Address2) > 1 Then 'Found at least one BET
            sTemp = sTemp.Substring(sTemp.IndexOf("{" & sChar & "BBRET_MyField" & sChar & ":"))

            Do While True
                If sTemp.IndexOf("{" & sChar & "BBRET_MyField" & sChar & ":", constBBRET_Address2) < 1 Then 'No further start of a record, this is the last one
                    sAns = sTemp
                    sTemp = ""
                Else
                    'Extract the record up to the start of the next one
                    sAns = sTemp.Substring(0, sTemp.IndexOf("{" & sChar & "BBRET_MyField" & sChar & ":", constBBRET_Address2))
                    sTemp = sTemp.Substring(sTemp.IndexOf("{" & sChar & "BBRET_MyField" & sChar & ":", constBBRET_Address2))

                End If

                iIndex += 1
                If asJson Is Nothing Then
                    ReDim Preserve asJson(0)
                Else
                    ReDim Preserve asJson(iIndex)
                End If
                asJson(iIndex) = sAns

                If sTemp = "" Then 'Finished when the last record is extracted
                    Exit Do
                End If

            Loop

        End If

        GARRALIX_ParseManually = asJson

    End Function
    Friend Function GARRALIX_ParseManuallyKonto(sResult As String) As String()
        Dim sTemp As String
        Dim sAns As String = ""
        Dim sChar As Object = """"
        Dim asJson() As String
        Dim iIndex As Integer = -1

        sTemp = sResult

        ' Offset 7 is used here instead of 10, so a BBRET_Type marker at index 7 or later counts.
        If sTemp.Length >= 7 AndAlso sTemp.IndexOf("{" & sChar & "BBRET_Type" & sChar & ":", 7) > 1 Then 'Found at least one BET
            sTemp = sTemp.Substring(sTemp.IndexOf("{" & sChar & "BBRET_Type" & sChar & ":"))

            Do While True
                If sTemp.IndexOf("{" & sChar & "BBRET_Type" & sChar & ":", 7) < 1 Then 'No further start of a record, this is the last one
                    sAns = sTemp
                    sTemp = ""
                Else
                    'Extract the record up to the start of the next one
                    sAns = sTemp.Substring(0, sTemp.IndexOf("{" & sChar & "BBRET_Type" & sChar & ":", 7))
                    sTemp = sTemp.Substring(sTemp.IndexOf("{" & sChar & "BBRET_Type" & sChar & ":", 7))
                End If

                iIndex += 1
                If asJson Is Nothing Then
                    ReDim Preserve asJson(0)
                Else
                    ReDim Preserve asJson(iIndex)
                End If
                asJson(iIndex) = sAns

                If sTemp = "" Then 'Finished when the last record is extracted
                    Exit Do
                End If

            Loop

        End If

        GARRALIX_ParseManuallyKonto = asJson

    End Function
    Friend Function Seaborn_ParseManually(sResult As String) As String()
        Dim sTemp As String
        Dim sAns As String = ""
        Dim sChar As Object = """"
        Dim asJson() As String
        Dim iIndex As Integer = -1

        sTemp = sResult

        If sTemp.IndexOf("{" & sChar & "BBRET_InvoiceNo" & sChar & ":", constBBRET_Address2) > 1 Then 'Found at least one BET
            'Starting point
            sTemp = Mid(sTemp, sTemp.IndexOf("{" & sChar & "BBRET_InvoiceNo" & sChar & ":") + 1)

            Do While True
                ' This test matches the < 1 used elsewhere, since a search from offset 10 returns
                ' either -1 or at least 10.
                If sTemp.IndexOf("{" & sChar & "BBRET_InvoiceNo" & sChar & ":", constBBRET_Address2) < 0 Then 'No further start of a record, this is the last one
                    sAns = sTemp
                    ' Any text without the invoice marker ends the loop below, because that end
                    ' test searches from offset 0. After the Else branch sTemp begins with the
                    ' marker at 0, so the loop goes on.
                    sTemp = "xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx"
                Else
                    'Extract the record up to the start of the next one
                    sAns = Left(sTemp, sTemp.IndexOf("{" & sChar & "BBRET_InvoiceNo" & sChar & ":", constBBRET_Address2))
                    sTemp = Mid(sTemp, sTemp.IndexOf("{" & sChar & "BBRET_InvoiceNo" & sChar & ":", constBBRET_Address2) + 1)
                End If

                iIndex += 1
                If asJson Is Nothing Then
                    ReDim Preserve asJson(0)
                Else
                    ReDim Preserve asJson(iIndex)
                End If
                asJson(iIndex) = sAns

                If sTemp.IndexOf("{" & sChar & "BBRET_InvoiceNo" & sChar & ":", 0) < 0 Then 'Finished if no record is left
                    Exit Do
                End If

            Loop

        End If

        Seaborn_ParseManually = asJson

    End Function
#End Region

End Class
