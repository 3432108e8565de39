' Reads an XML mapping file that describes the layout of an import file (delimited, Excel or
' fixed-width) and uses it to pull field values out of each input line. Construction only creates
' an empty DOM and sets defaults. Init then loads the file, copies the attributes of the General
' element into fields, and works out where the year, month and day sit inside a date string.
' GetData finds a field's element by name, cuts its text from the line and converts Amount,
' PaymentDate and Type values using those cached settings. Option Compare Text makes every string
' comparison and InStr here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("Mapping_NET.Mapping")>
Public Class Mapping
    ' local copy of the XML mapping document
    Private bInitialized As Boolean
    ''' <summary>
    ''' The mapping DOM that every Get method queries. It stays an empty document when Init finds no
    ''' mapping file.
    ''' </summary>
    Private oXMLMappingObject As MSXML2.DOMDocument40
    ' Common for all - can be set by user
    Private iHeaderLines As Short
    Private iFooterLines As Short
    ''' <summary>
    ''' Used both to split lines in GetData and to join accumulated header lines in PassHeaderline.
    ''' </summary>
    Private sDelimiter As String
    Private sSurroundChar As String
    Private sDateFormat As String
    Private sDateDelim As String
    ''' <summary>
    ''' When positive, GetData moves any payment date earlier than this many bank days from today
    ''' forward to that bank day.
    ''' </summary>
    Private iDateAddDays As Short
    Private sCountry As String
    Private sAmountThousandSep As String
    Private sAmountDecimalSep As String
    ''' <summary>
    ''' Raw values in the Type column that GetData maps to the one-letter codes D, I, S and M.
    ''' </summary>
    Private sTypeFormatDomestic As String
    Private sTypeFormatInternational As String
    Private sTypeFormatSalary As String
    Private sTypeFormatMass As String
    ' Common private variables - set step by step
    Private sLine As String
    Private sFileType As String
    Private sHeaderLine As String
    Private sFooterLine As String
    ' private variable to hold starting pos/length of date if variable format
    Private iDayStart As Short
    Private iMonthStart As Short
    Private iYearStart As Short
    Private iYearLength As Short
    Private iMonthLength As Short
    Private iDayLength As Short

    Private nLineNo As Double ' Not in use

    ' Generic functions
    ' --------------------------------------------------------------------
    ' READ PROPERTIES FROM (GENERAL) IN MAPPING FILE
    Public ReadOnly Property NoOfHeaderLines() As Short
        Get
            NoOfHeaderLines = iHeaderLines
        End Get
    End Property
    Public ReadOnly Property NoOfFooterLines() As Short
        Get
            NoOfFooterLines = iFooterLines
        End Get
    End Property

    ''' <summary>
    ''' Returns the numeric Pos attribute of the first element named sVariable found below the root,
    ''' or 0 when there is none. Val stops at the first character it cannot parse, so a combined Pos
    ''' of "2+4" gives 2.
    ''' </summary>
    Public Function GetPos(ByRef sVariable As String) As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        GetPos = 0

        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/" & sVariable) 'We searched through the whole DOM XML tree for the value "//"
        If Not oXMLMappingNode Is Nothing Then
            GetPos = Val(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue)
        End If

        oXMLMappingNode = Nothing

    End Function
    ''' <summary>
    ''' Same lookup as GetPos, but for the Length attribute. It returns 0 when the element is
    ''' absent.
    ''' </summary>
    Public Function GetLength(ByRef sVariable As String) As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        GetLength = 0

        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/" & sVariable)
        If Not oXMLMappingNode Is Nothing Then
            GetLength = Val(oXMLMappingNode.attributes.getNamedItem("Length").nodeValue)
        End If

        oXMLMappingNode = Nothing

    End Function
    ''' <summary>
    ''' Reads the General element straight from the DOM instead of the cached sFileType. The result
    ''' stays Nothing when General is missing.
    ''' </summary>
    Public Function GetFileType() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")
        If Not oXMLMappingNode Is Nothing Then
            GetFileType = oXMLMappingNode.attributes.getNamedItem("FileType").nodeValue
        End If

        oXMLMappingNode = Nothing

    End Function
    Public Function GetDelimiter() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")

        If Not oXMLMappingNode Is Nothing Then
            GetDelimiter = oXMLMappingNode.attributes.getNamedItem("Delimiter").nodeValue
        End If

        oXMLMappingNode = Nothing

    End Function
    Public Function GetSurround() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")

        If Not oXMLMappingNode Is Nothing Then
            GetSurround = oXMLMappingNode.attributes.getNamedItem("Surround").nodeValue
        End If

        oXMLMappingNode = Nothing

    End Function
    ''' <summary>
    ''' Unlike NoOfHeaderLines, this rereads the DOM each time instead of using the value cached by
    ''' Init.
    ''' </summary>
    Public Function GetHeaderLines() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")

        If Not oXMLMappingNode Is Nothing Then
            GetHeaderLines = Val(oXMLMappingNode.attributes.getNamedItem("HeaderLines").nodeValue)
        End If

        oXMLMappingNode = Nothing

    End Function
    ''' <summary>
    ''' Returns an empty string rather than Nothing when the General element is missing.
    ''' </summary>
    Public Function GetThousandSep() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        GetThousandSep = ""
        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")
        If Not oXMLMappingNode Is Nothing Then
            GetThousandSep = oXMLMappingNode.attributes.getNamedItem("AmountThousandSep").nodeValue
        End If

        oXMLMappingNode = Nothing

    End Function
    Public Function GetDecimalSep() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement

        GetDecimalSep = ""
        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")
        If Not oXMLMappingNode Is Nothing Then
            GetDecimalSep = oXMLMappingNode.attributes.getNamedItem("AmountDecimalSep").nodeValue
        End If

        oXMLMappingNode = Nothing

    End Function
    Public Function GetDateFormat() As Object
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement

        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")
        If Not oXMLMappingNode Is Nothing Then
            GetDateFormat = oXMLMappingNode.attributes.getNamedItem("DateFormat").nodeValue
        End If

        oXMLMappingNode = Nothing

    End Function
    ''' <summary>
    ''' Main extraction routine, and it depends on Init having run. It finds the field's element,
    ''' reads Pos, Length, Type and Fixed, and takes the raw text either by delimiter index or by
    ''' fixed position. It then post-processes by field name: Amount becomes a number, PaymentDate
    ''' becomes a date, Type becomes a one-letter code, and anything else is trimmed text.
    ''' </summary>
    Public Function GetData(ByRef sLine As String, ByRef sVariable As String) As Object
        Dim iPos As Short
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode
        Dim oXMLAttribute As MSXML2.IXMLDOMElement
        Dim sVariableType As String
        Dim sVariableFixed As String
        Dim sReturn As String
        Dim sYear As String
        Dim iSubLen As Integer
        Dim rStringPos As Short
        Dim rStringLength As Short

        oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/" & sVariable) 'We searched through the whole DOM XML tree for the value "//" + variable
        If Not oXMLMappingNode Is Nothing Then
            ' Check for fixed value

            'Codes for pos: "2+4" - first position in line + position in value
            'We support consolidating more values. THen the values are returned together with a space between.
            If InStr(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue, "+") > 0 Then
                ' A Pos of "2+4" gives rStringPos 2 and iSubLen 4. In delimited mode, columns 2
                ' and 4 are then joined with a space; in fixed mode iSubLen is ignored.
                rStringPos = Val(Left(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue, InStr(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue, "+") - 1))
                iSubLen = Val(Mid(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue, InStr(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue, "+") + 1))
            Else
                rStringPos = Val(oXMLMappingNode.attributes.getNamedItem("Pos").nodeValue)
                iSubLen = 0
            End If

            rStringLength = Val(oXMLMappingNode.attributes.getNamedItem("Length").nodeValue)
            If Not oXMLMappingNode.attributes.getNamedItem("Type") Is Nothing Then
                sVariableType = oXMLMappingNode.attributes.getNamedItem("Type").nodeValue
            End If
            If Not oXMLMappingNode.attributes.getNamedItem("Fixed") Is Nothing Then
                sVariableFixed = oXMLMappingNode.attributes.getNamedItem("Fixed").nodeValue
            End If

            ' Because of Option Compare Text, "delimited" or "EXCEL" in the mapping file also
            ' match here.
            If sFileType = "Delimited" Or sFileType = "Excel" Then

                ' A non-empty Fixed attribute replaces whatever the line holds, so every record
                ' gets the same value.
                If Not EmptyString(sVariableFixed) Then
                    '22.02.2018 - Mapping if fixed values in mapping file. We use the same code as Fixed
                    'Delimited example could have DATE types and DEBET and CREDIT types
                    sReturn = sVariableFixed

                Else 'Could have been named as not empty if sFileType = Fixed is an inmport file with no mapping file.
                    sReturn = xDelim(sLine, sDelimiter, rStringPos, sSurroundChar, "", "")
                    If iSubLen > 0 Then
                        sReturn = sReturn & " " & xDelim(sLine, sDelimiter, iSubLen, sSurroundChar, "", "")
                    End If
                End If
            ElseIf sFileType = "Fixed" Then

                ' A Fixed value takes priority in fixed-width mode as well.
                If Not EmptyString(sVariableFixed) Then
                    sReturn = sVariableFixed
                ElseIf rStringPos > 0 And rStringLength > 0 Then
                    ' Pos 10 with Length 6 takes characters 10 to 15. If either is 0, sReturn
                    ' stays empty.
                    sReturn = Mid(sLine, rStringPos, rStringLength)
                End If

            Else
                'XML: maybe in a later version, using the same mapping file as use for input
                'maybe by using a link in the input mappingfile
                ' Not implemented yet, maybe never
            End If
            If sVariable = "Amount" Then
                ' The text is normalised using the configured thousand and decimal separators
                ' before Val turns it into a number.
                sReturn = ConvertToAmount(sReturn, sAmountThousandSep, sAmountDecimalSep, True, False)
                GetData = Val(sReturn)
            ElseIf sVariable = "PaymentDate" Then
                ' Handle date formats
                oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")

                sVariableFixed = sDateFormat
                ' A "Today" format ignores the line content and uses the current date.
                If sVariableFixed = "Today" Then
                    sYear = DateToString(Today)
                Else
                    ' A two-digit year is prefixed with "20", and the parts are reassembled as
                    ' year, month and day. For DD.MM.YYYY that means characters 7-10, then 4-5,
                    ' then 1-2.
                    If iYearLength = 4 Then
                        sYear = Mid(sReturn, iYearStart, iYearLength)
                    Else
                        sYear = "20" & Mid(sReturn, iYearStart, iYearLength)
                    End If
                    sYear = sYear & Mid(sReturn, iMonthStart, iMonthLength)
                    sYear = sYear & Mid(sReturn, iDayStart, iDayLength)
                End If
                sReturn = sYear

                ' A date earlier than the bank day lying iDateAddDays ahead of today, as computed
                ' by GetBankday for sCountry, is replaced by that bank day.
                If iDateAddDays > 0 Then
                    If StringToDate(sReturn) < GetBankday(Today, sCountry, iDateAddDays) Then 'Pay date older than added number of days then add some days to current day
                        sReturn = DateToString(GetBankday(Today, sCountry, iDateAddDays))
                    End If
                End If

                GetData = StringToDate(sReturn)
            ElseIf sVariable = "Type" Then
                'Always return type as a one letter value - mapping of domestic, salary and international values in mappingfile
                If sReturn = sTypeFormatDomestic Then
                    sReturn = "D"
                ElseIf sReturn = sTypeFormatInternational Then
                    sReturn = "I"
                ElseIf sReturn = sTypeFormatMass Then
                    sReturn = "M"
                ElseIf sReturn = sTypeFormatSalary Then
                    sReturn = "S"
                Else
                    'Return blank or given value
                End If
                ' Unmatched values are returned as they are, untrimmed.
                GetData = sReturn
            Else
                ' Only this general branch trims. Amount, PaymentDate and Type values are handled
                ' above without Trim.
                GetData = Trim(sReturn)
            End If
        Else
            'Support for missing PaymentDate in import mapping file
            If sVariable = "PaymentDate" And sDateFormat = "Today" Then
                sReturn = DateToString(Today)
                GetData = StringToDate(sReturn)
            Else
                GetData = ""
            End If
        End If

        oXMLMappingNode = Nothing

    End Function
    ''' <summary>
    ''' Appends each header line to sHeaderLine, separated by sDelimiter, and stores the first line
    ''' as is. Neither Init nor anything else shown clears sHeaderLine, so it keeps growing for the
    ''' life of the object.
    ''' </summary>
    Public Function PassHeaderline(ByRef sLine As String) As Object

        ' make it simpler, let this function both set and get
        ' sHeader line for later use in variable call. Also
        ' Modify sHeaderline to be done now - after fileread
        ' instead of when needed!
        If Not EmptyString(sHeaderLine) Then
            sHeaderLine = sHeaderLine & sDelimiter & sLine
        Else
            sHeaderLine = sLine
        End If

    End Function
    ''' <summary>
    ''' Only the most recent footer line is kept.
    ''' </summary>
    Public Function PassFooterline(ByRef sLine As String) As Object
        sFooterLine = sLine
    End Function

    ''' <summary>
    ''' Defaults used when Init finds no mapping file: a semicolon-delimited file, YYMMDD dates and
    ''' a comma decimal separator.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Common
        bInitialized = False
        iHeaderLines = 0
        iFooterLines = 0

        ' Common local variables
        sLine = ""
        sDelimiter = ";" 'semicolon
        sSurroundChar = ""
        sDateFormat = "YYMMDD"
        sAmountThousandSep = ""
        sAmountDecimalSep = ","
        sTypeFormatDomestic = ""
        sTypeFormatInternational = ""
        sTypeFormatSalary = ""
        sTypeFormatMass = ""

        sFileType = "Delimited"

    End Sub

    ''' <summary>
    ''' The DOM must exist before Init can load into it.
    ''' </summary>
    Public Sub New()
        oXMLMappingObject = New MSXML2.DOMDocument40
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Must run before GetData, since it fills the settings and date positions that GetData reads.
    ''' iDateAddDays and sCountry are reset on every call. The file is loaded only when the name is
    ''' non-empty and Dir finds it; otherwise the constructor defaults remain.
    ''' </summary>
    Public Sub Init(ByRef sMappingFilename As String)
        Dim oXMLMappingNode As MSXML2.IXMLDOMNode

        nLineNo = 0
        iDateAddDays = 0
        sCountry = ""

        ' Read mapping file
        If Len(sMappingFilename) > 0 And Len(Dir(sMappingFilename)) > 0 Then
            oXMLMappingObject.load((sMappingFilename))
            oXMLMappingNode = oXMLMappingObject.selectSingleNode("//*/General")
            ' Attribute names in XML are case-sensitive, so the spelling "Headerlines" must match
            ' the mapping file exactly.
            iHeaderLines = Val(oXMLMappingNode.attributes.getNamedItem("Headerlines").nodeValue)
            If Not oXMLMappingNode.attributes.getNamedItem("Footerlines") Is Nothing Then
                iFooterLines = Val(oXMLMappingNode.attributes.getNamedItem("Footerlines").nodeValue)
            End If
            sDelimiter = oXMLMappingNode.attributes.getNamedItem("Delimiter").nodeValue
            sSurroundChar = oXMLMappingNode.attributes.getNamedItem("Surround").nodeValue
            If Not oXMLMappingNode.attributes.getNamedItem("DateFormat") Is Nothing Then
                sDateFormat = oXMLMappingNode.attributes.getNamedItem("DateFormat").nodeValue
            End If
            ' An empty DateFormat attribute falls back to DD/MM/YYYY.
            If EmptyString(sDateFormat) Then
                sDateFormat = "DD/MM/YYYY"
            End If
            If Not oXMLMappingNode.attributes.getNamedItem("DateAddDays") Is Nothing Then
                iDateAddDays = Val(oXMLMappingNode.attributes.getNamedItem("DateAddDays").nodeValue)
            End If
            sAmountThousandSep = oXMLMappingNode.attributes.getNamedItem("AmountThousandSep").nodeValue
            sAmountDecimalSep = oXMLMappingNode.attributes.getNamedItem("AmountDecimalSep").nodeValue
            ' An empty decimal separator falls back to a period.
            If EmptyString(sAmountDecimalSep) Then
                sAmountDecimalSep = "."
            End If
            If Not oXMLMappingNode.attributes.getNamedItem("TypeFormatDomestic") Is Nothing Then
                sTypeFormatDomestic = oXMLMappingNode.attributes.getNamedItem("TypeFormatDomestic").nodeValue
            End If
            If Not oXMLMappingNode.attributes.getNamedItem("TypeFormatInternational") Is Nothing Then
                sTypeFormatInternational = oXMLMappingNode.attributes.getNamedItem("TypeFormatInternational").nodeValue
            End If
            If Not oXMLMappingNode.attributes.getNamedItem("TypeFormatSalary") Is Nothing Then
                sTypeFormatSalary = oXMLMappingNode.attributes.getNamedItem("TypeFormatSalary").nodeValue
            End If
            If Not oXMLMappingNode.attributes.getNamedItem("TypeFormatMass") Is Nothing Then
                sTypeFormatMass = oXMLMappingNode.attributes.getNamedItem("TypeFormatMass").nodeValue
            End If
            sFileType = oXMLMappingNode.attributes.getNamedItem("FileType").nodeValue

        End If 'If len(sMappingFilename) >0

        ' Set even when no file was loaded, because the defaults are usable on their own.
        bInitialized = True

        'Use constant string length for ".", "-", "/"
        Dim delimShift As Short = 0
        ' Only one separator is recognised, tested in the order "/", "." and "-". Each separator
        ' adds one position to every part that follows it.
        If InStr(sDateFormat, "/") > 0 Then
            sDateDelim = "/"
            delimShift = 1
        ElseIf InStr(sDateFormat, ".") > 0 Then
            sDateDelim = "."
            delimShift = 1
        ElseIf InStr(sDateFormat, "-") > 0 Then
            sDateDelim = "-"
            delimShift = 1
        Else
            sDateDelim = ""
            delimShift = 0
        End If

        ' Removing the separator reduces the format to one of the eight listed patterns. For
        ' "DD/MM/YYYY" this gives DDMMYYYY with delimShift 1, so the day starts at 1, the month at
        ' 4 and the year at 7. Option Compare Text also lets lower-case patterns match.
        Select Case Replace(sDateFormat, sDateDelim, "")
            Case "YYYYMMDD"
                iYearStart = 1
                iYearLength = 4
                iMonthStart = 5 + delimShift
                iMonthLength = 2
                ' Two separators come before the third part, so the shift is added twice: position
                ' 7 becomes 9 when separators are present.
                iDayStart = 7 + delimShift + delimShift
                iDayLength = 2
            Case "YYYYDDMM"
                iYearStart = 1
                iYearLength = 4
                iMonthStart = 7 + delimShift + delimShift
                iMonthLength = 2
                iDayStart = 5 + delimShift
                iDayLength = 2
            Case "DDMMYYYY"
                iYearStart = 5 + delimShift + delimShift
                iYearLength = 4
                iMonthStart = 3 + delimShift
                iMonthLength = 2
                iDayStart = 1
                iDayLength = 2
            Case "MMDDYYYY"
                iYearStart = 5 + delimShift + delimShift
                iYearLength = 4
                iMonthStart = 1
                iMonthLength = 2
                iDayStart = 3 + delimShift
                iDayLength = 2
            Case "YYMMDD"
                iYearStart = 1
                iYearLength = 2
                iMonthStart = 3 + delimShift
                iMonthLength = 2
                iDayStart = 5 + delimShift + delimShift
                iDayLength = 2
            Case "YYDDMM"
                iYearStart = 1
                iYearLength = 2
                iMonthStart = 5 + delimShift + delimShift
                iMonthLength = 2
                iDayStart = 3 + delimShift
                iDayLength = 2
            Case "DDMMYY"
                iYearStart = 5 + delimShift + delimShift
                iYearLength = 2
                iMonthStart = 3 + delimShift
                iMonthLength = 2
                iDayStart = 1
                iDayLength = 2
            Case "MMDDYY"
                iYearStart = 5 + delimShift + delimShift
                iYearLength = 2
                iMonthStart = 1
                iMonthLength = 2
                iDayStart = 3 + delimShift
                iDayLength = 2
        End Select
    End Sub
    ''' <summary>
    ''' Releases the DOM. It only runs when a caller invokes it explicitly.
    ''' </summary>
    Public Sub Class_Terminate_Renamed()
        oXMLMappingObject = Nothing
    End Sub
End Class
