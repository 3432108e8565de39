Option Compare Text
Option Strict Off
Option Explicit On

Imports DGVPrinterHelper
Imports System.IO
Imports System.Windows.Forms
Imports System.Math
Imports System.Xml.XPath
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class CAppAdmExport

    ' Some Common variables used while writing file:
    Dim sBackupPath As String = ""
	Private bWrite80 As Boolean = False

	' Object holding all mappings:
	Private xmlMapDoc As New MSXML2.DOMDocument40
    Dim mrEDISettingsExport As New CEdiSettingsExport
    Dim xmlParameterDoc As New MSXML2.DOMDocument40

#Region "Typical EDI segments / elements"
	Private Function WriteNADSegment(ByRef bE_Information As Boolean, ByRef bStructured As Boolean, Optional ByRef sQualifier As String = "", Optional ByRef bJustTheName As Boolean = False, Optional ByRef bIncomingPayment As Boolean = False) As Boolean
		' Writes NAD Segment
		Dim bSegmentOK As Boolean
		Dim sTxt As String
		' Structured Address           
		Dim sValue As String
		' Each bAdr flag marks that its sAdr slot holds text; slots are filled in order 1 to 4
		' with no gaps, so a later line never sits in a slot above an empty one.
		Dim bAdr1 As Boolean = False
		Dim sAdr1 As String
		Dim bAdr2 As Boolean = False
		Dim sAdr2 As String
		Dim bAdr3 As Boolean = False
		Dim sAdr3 As String
		Dim bAdr4 As Boolean = False ' Citycode and zipcode in one line
		Dim sAdr4 As String

		If bE_Information Then
			' Compacts the E address: each non-empty line goes to the first free slot, so E_Adr1
			' empty, E_Adr2 "Street 1" and E_Adr3 "PO Box 5" give sAdr1 "Street 1" and sAdr2 "PO
			' Box 5".
			If Not EmptyString(oPayment.E_Adr1) Then
				sAdr1 = Trim(CheckForSeperators(oPayment.E_Adr1))
				bAdr1 = True
			End If
			If Not EmptyString(oPayment.E_Adr2) Then
				If bAdr1 Then
					sAdr2 = Trim(CheckForSeperators(oPayment.E_Adr2))
					bAdr2 = True
				Else
					sAdr1 = Trim(CheckForSeperators(oPayment.E_Adr2))
					bAdr1 = True
				End If
			End If
			If Not EmptyString(oPayment.E_Adr3) Then
				If bAdr1 Then
					If bAdr2 Then
						sAdr3 = Trim(CheckForSeperators(oPayment.E_Adr3))
						bAdr3 = True
					Else
						sAdr2 = Trim(CheckForSeperators(oPayment.E_Adr3))
						bAdr2 = True
					End If
				Else
					sAdr1 = Trim(CheckForSeperators(oPayment.E_Adr3))
					bAdr1 = True
				End If
			End If
			' If we miss Adr2, move Adr3 to Adr2 and skip Adr3
			If Not bStructured Then
				' Put epostadresse in sAdr4:
				sValue = ""
				' Only for the unstructured form, zip and city are joined with a space into one
				' line placed in the next free slot; with one address line plus zip "0150" and
				' city "Oslo" the result is sAdr2 "0150 Oslo", and sAdr4 is used only when three
				' lines are already taken.
				If Not EmptyString(oPayment.E_Zip & oPayment.E_City) Then
					If EmptyString(oPayment.E_Zip) Then
						sValue = Trim(CheckForSeperators(oPayment.E_City))
					ElseIf EmptyString(oPayment.E_City) Then
						sValue = Trim(CheckForSeperators(oPayment.E_Zip))
					Else
						sValue = Trim(CheckForSeperators(oPayment.E_Zip)) & " " & Trim(CheckForSeperators(oPayment.E_City))
					End If
					If bAdr1 Then
						If bAdr2 Then
							If bAdr3 Then
								sAdr4 = sValue
								bAdr4 = True
							Else
								sAdr3 = sValue
								bAdr3 = True
							End If
						Else
							sAdr2 = sValue
							bAdr2 = True
						End If
					Else
						sAdr1 = sValue
						bAdr1 = True
					End If
				End If
			End If
		Else

            ' Same compaction and zip/city placement as the E branch, reading the I_ fields
            ' instead.
            If Not EmptyString(oPayment.I_Adr1) Then
                sAdr1 = Trim(CheckForSeperators(oPayment.I_Adr1))
                bAdr1 = True
            End If
            If Not EmptyString(oPayment.I_Adr2) Then
                If bAdr1 Then
                    sAdr2 = Trim(CheckForSeperators(oPayment.I_Adr2))
                    bAdr2 = True
                Else
                    sAdr1 = Trim(CheckForSeperators(oPayment.I_Adr2))
                    bAdr1 = True
                End If
            End If
            If Not EmptyString(oPayment.I_Adr3) Then
                If bAdr1 Then
                    If bAdr2 Then
                        sAdr3 = Trim(CheckForSeperators(oPayment.I_Adr3))
                        bAdr3 = True
                    Else
                        sAdr2 = Trim(CheckForSeperators(oPayment.I_Adr3))
                        bAdr2 = True
                    End If
                Else
                    sAdr1 = Trim(CheckForSeperators(oPayment.I_Adr3))
                    bAdr1 = True
                End If
            End If
            ' If we miss Adr2, move Adr3 to Adr2 and skip Adr3
            If Not bStructured Then
                ' Put epostadresse in sAdr4:
                sValue = ""
                If Not EmptyString(oPayment.I_Zip & oPayment.I_City) Then
                    If EmptyString(oPayment.I_Zip) Then
                        sValue = Trim(CheckForSeperators(oPayment.I_City))
                    ElseIf EmptyString(oPayment.I_City) Then
                        sValue = Trim(CheckForSeperators(oPayment.I_Zip))
                    Else
                        sValue = Trim(CheckForSeperators(oPayment.I_Zip)) & " " & Trim(CheckForSeperators(oPayment.I_City))
                    End If
                    If bAdr1 Then
                        If bAdr2 Then
                            If bAdr3 Then
                                sAdr4 = sValue
                                bAdr4 = True
                            Else
                                sAdr3 = sValue
                                bAdr3 = True
                            End If
                        Else
                            sAdr2 = sValue
                            bAdr2 = True
                        End If
                    Else
                        sAdr1 = sValue
                        bAdr1 = True
                    End If
                End If
            End If
        End If

        sValue = ""
		sTxt = "NAD+"
		If bE_Information Then
			If sQualifier = "" Then
				sTxt = sTxt & "BE++"
			Else
				sTxt = sTxt & sQualifier & "++"
			End If
			' Structured layout puts the name in its own element after an empty one, then up to
			' three address lines joined by colons, then city, an empty element, zip and country;
			' name "Name", one line "Street 1", city "Oslo", zip "0150" and country "NO" give
			' NAD+BE+++Name+Street 1+Oslo++0150+NO.
			If bStructured Then
				sTxt = sTxt & "+" ' C080 DataSender Code
				' Neste del skal alltid med, da navn er obligatorisk
				If Not EmptyString(oPayment.E_Name) Then
					bSegmentOK = True
					' The name is cut to 35 characters before escaping, so escape characters
					' do not count toward the 35.
					sTxt = sTxt & CheckForSeperators(Left(Trim(oPayment.E_Name), 35))
				End If
				' With bJustTheName set the segment ends after the name, and no address, city, zip
				' or country is added.
				If Not bJustTheName Then
					sValue = "+"
					' 1
					If bAdr1 Then
						bSegmentOK = True
						' Address lines were escaped before this cut, so here escape characters do
						' count toward the 35, unlike for the name.
						sTxt = sTxt & sValue & Left(sAdr1, 35)
						sValue = ":"
					Else
						sValue = sValue & ":"
					End If
					' 2
					If bAdr2 Then
						bSegmentOK = True
						sTxt = sTxt & sValue & Left(sAdr2, 35)
						sValue = ":"
					Else
						sValue = sValue & ":"
					End If

					' 3
					If bAdr3 Then
						bSegmentOK = True
						sTxt = sTxt & sValue & Left(sAdr3, 35)
						sValue = ":"
					Else
						sValue = sValue & ":"
					End If
					' Dropping the colons leaves sValue as "" when any address line was written,
					' or "+" when none was, so the city always lands in the element after the
					' street element.
					sValue = Replace(sValue, ":", "")
					If Not EmptyString(oPayment.E_City) Then
						bSegmentOK = True
						sTxt = sTxt & sValue & "+" & Left(Trim(CheckForSeperators(oPayment.E_City)), 35)
						sValue = "++"
					Else
						' With no city, three plus signs are held back so a following zip still
						' lands in its own element after the empty city and the empty element
						' between.
						sValue = sValue & "+++"
					End If
					If Not EmptyString(oPayment.E_Zip) Then
						bSegmentOK = True
						sTxt = sTxt & sValue & Trim(oPayment.E_Zip)
						sValue = "+"
					Else
						sValue = sValue & "+"
					End If
					' The country code is added only when it is exactly two characters; any other
					' length leaves the segment ending at the zip, city or address.
					If Len(oPayment.E_CountryCode) = 2 Then
						sTxt = sTxt & sValue & Trim(oPayment.E_CountryCode)
					Else
						' IF 2 chars in ISO country - code
						' skip C819;3207
					End If
				End If
			Else ' Unstructured format
				' Neste del skal alltid med, da navn er obligatorisk
				If Not EmptyString(oPayment.E_Name) Then
					bSegmentOK = True
					sTxt = sTxt & CheckForSeperators(Left(Trim(oPayment.E_Name), 35))
				End If
                ' Unstructured layout chains name and up to four lines (the last can be zip and
                ' city) with colons in one element, e.g. NAD+BE++Name:Street 1:0150 Oslo, and a
                ' two-letter country code follows after five plus signs.
                If Not bJustTheName Then
                    If bAdr1 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr1, 35)
                    End If
                    If bAdr2 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr2, 35)
                    End If
                    If bAdr3 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr3, 35)
                    End If
                    If bAdr4 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr4, 35)
                    End If
                    If Len(oPayment.E_CountryCode) = 2 Then
                        sTxt = sTxt & "+++++" & oPayment.E_CountryCode
                    Else
                        ' A missing or non two-letter country code is an error only for payments
                        ' with PayType "I" that are not incoming; ErrorWritingEDI raises it if
                        ' bRaiseValidationError is set, otherwise the segment is still written
                        ' without a country.
                        If oPayment.PayType = "I" And Not bIncomingPayment Then
                            ' MERK test for intl.
                            ErrorWritingEDI(1, "WriteNADSegment", "The beneficiaries country code is mandatory for cross-border payments." & vbCrLf & vbCrLf & "Contact Your dealer.")
                        End If
                    End If
                End If
			End If
		Else ' I_Information, the other party in the file:
			If sQualifier = "" Then
				sTxt = sTxt & "OY++"
			Else
				sTxt = sTxt & sQualifier & "++"
			End If
			If bStructured Then
				sTxt = sTxt & "+" ' C080 DataSender Code
				' Next block must always be included, because name is mandatory:
				If Not EmptyString(oPayment.I_Name) Then
					bSegmentOK = True
					sTxt = sTxt & CheckForSeperators(Left(Trim(oPayment.I_Name), 35))
				End If
				If Not bJustTheName Then
					sValue = "+"
					' 1
					If bAdr1 Then
						bSegmentOK = True
						sTxt = sTxt & sValue & Left(sAdr1, 35)
						sValue = ":"
					Else
						sValue = sValue & ":"
					End If
					' 2
                    If bAdr2 Then
                        bSegmentOK = True
                        sTxt = sTxt & sValue & Left(sAdr2, 35)
                        sValue = ":"
                    Else
                        sValue = sValue & ":"
                    End If

                    ' 3
                    If bAdr3 Then
                        bSegmentOK = True
                        sTxt = sTxt & sValue & Left(sAdr3, 35)
                        sValue = ":"
                    Else
                        sValue = sValue & ":"
                    End If
                    sValue = Replace(sValue, ":", "")
                    If Not EmptyString(oPayment.I_City) Then
                        bSegmentOK = True
                        sTxt = sTxt & sValue & "+" & Left(Trim(CheckForSeperators(oPayment.I_City)), 35)
                        sValue = "++"
                    Else
                        sValue = sValue & "+++"
                    End If
                    If Not EmptyString(oPayment.I_Zip) Then
                        bSegmentOK = True
                        sTxt = sTxt & sValue & Trim(oPayment.I_Zip)
                        sValue = "+"
                    Else
                        sValue = sValue & "+"
                    End If
                    If Len(oPayment.I_CountryCode) = 2 Then
                        sTxt = sTxt & sValue & Trim(oPayment.I_CountryCode)
                    Else
                        ' IF 2 chars in ISO country - code
                        ' skip C819;3207
                    End If
                    If Right(sTxt, 2) = "++" Then
                        sTxt = Left(sTxt, Len(sTxt) - 2)
                    End If
                End If
            Else ' Unstructured format
                ' Next block must always be included, because name is mandatory:
                If Not EmptyString(oPayment.I_Name) Then
                    bSegmentOK = True
                    sTxt = sTxt & CheckForSeperators(Left(Trim(oPayment.I_Name), 35))
                End If
                If Not bJustTheName Then
                    If bAdr1 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr1, 35)
                    End If
                    If bAdr2 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr2, 35)
                    End If
                    If bAdr3 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr3, 35)
                    End If
                    If bAdr4 Then
                        bSegmentOK = True
                        sTxt = sTxt & ":" & Left(sAdr4, 35)
                    End If
                    If Len(oPayment.I_CountryCode) = 2 Then
                        sTxt = sTxt & "+++++" & oPayment.I_CountryCode
                    End If
                End If

            End If
        End If
        ' The segment is written only if a name, address line, city or zip was added; a country
        ' code alone does not set bSegmentOK, so a segment holding only the qualifier and country
        ' is not written.
        If bSegmentOK Then
            bSegmentOK = WriteSegment(sTxt)
        End If
    End Function

    ''' <summary>
    ''' Builds RFF+qualifier:reference; the reference is escaped, right-trimmed and then cut to
    ''' iMaxLength (35 by default), so escape characters count toward the limit. "RFF+" is four
    ''' characters, so the segment is skipped only when qualifier and reference are both empty;
    ''' qualifier CR and reference ABC give RFF+CR:ABC.
    ''' </summary>
    Private Function WriteRFFSegment(ByRef sQualifier As String, ByRef sReference As String, Optional ByRef iMaxLength As Short = 35) As Boolean
        Dim bSegmentOK As Boolean
        Dim sTxt As String
        sTxt = "RFF+" & sQualifier
        If Not EmptyString(sReference) Then
            sTxt = sTxt & ":" & Left(RTrim(CheckForSeperators(sReference)), iMaxLength)
        End If
        If Len(sTxt) > 4 Then
            bSegmentOK = WriteSegment(sTxt)
        End If
    End Function

    ''' <summary>
    ''' The counter is raised before use, so the first call after it is zero writes SEQ++1; Trim
    ''' removes the leading blank that Str puts in front of a positive number.
    ''' </summary>
    Private Function WriteSEQSegment() As Boolean
        Dim bSegmentOK As Boolean
        Dim sTxt As String

        lSEQCounter = lSEQCounter + 1

        sTxt = "SEQ++" & Trim(Str(lSEQCounter))

        bSegmentOK = WriteSegment(sTxt)

    End Function

    ''' <summary>
    ''' lSegmentCounter is raised before it is written as the first element; the second element is
    ''' the caller's UNH reference, or lUNHCounter when none is given, so a counter of 11 with
    ''' lUNHCounter 3 and no reference gives UNT+12+3.
    ''' </summary>
    Private Function WriteUNTSegment(Optional ByRef sUNHReference As String = "") As Boolean
        Dim bSegmentOK As Boolean
        Dim sTxt As String

        lSegmentCounter = lSegmentCounter + 1
        If EmptyString(sUNHReference) Then
            sTxt = "UNT+" & Trim(Str(lSegmentCounter)) & "+" & Trim(Str(lUNHCounter))
            bSegmentOK = WriteSegment(sTxt)
        Else
            sTxt = "UNT+" & Trim(Str(lSegmentCounter)) & "+" & sUNHReference
            bSegmentOK = WriteSegment(sTxt)
        End If

    End Function

    ''' <summary>
    ''' Closes the interchange with lUNHCounter as the message count followed by the caller's UNB
    ''' reference, e.g. UNZ+3+ and then that reference; lUNHCounter is read here, not changed.
    ''' </summary>
    Private Function WriteUNZSegment(ByRef sUNBReference As String) As Boolean
        Dim bSegmentOK As Boolean
        Dim sTxt As String

        sTxt = "UNZ+" & Trim(Str(lUNHCounter)) & "+" & sUNBReference
        bSegmentOK = WriteSegment(sTxt)

    End Function
#End Region

    ''' <summary>
    ''' Raises error lNumber from sSource when bRaiseValidationError is set, and otherwise returns
    ''' without doing anything. When bJustWarning is set and a payment is current, the message is
    ''' prefixed with payee name, payment date, currency and amount; the amount is held in
    ''' hundredths, so 123456 shows as 1,234.56. Because sMessage is ByRef, a variable passed in
    ''' keeps the prefixed text.
    ''' </summary>
    Friend Function ErrorWritingEDI(ByRef lNumber As Integer, ByRef sSource As String, ByRef sMessage As String) As Boolean

        If bRaiseValidationError Then
            If Not oPayment Is Nothing Then
                If bJustWarning Then
                    sMessage = oPayment.E_Name & " - " & oPayment.DATE_Payment & " - " & oPayment.MON_InvoiceCurrency & " " & VB6.Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf & sMessage
                End If
            End If
            ' A warning is raised the same way as an error. Err.Raise throws, so the caller's
            ' write stops unless the caller handles the error.
            Err.Raise(lNumber, sSource, sMessage)
        End If

    End Function

    ''' <summary>
    ''' Resets the four position indexes and the message counter; New calls it, so each new exporter
    ''' starts with lUNHCounter at zero.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        lBabelFileIndex = 0
        lBatchIndex = 0
        lPaymentIndex = 0
        lInvoiceIndex = 0

        lUNHCounter = 0

    End Sub

    Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Strips group, element and segment separators from the end until another character is found,
    ''' e.g. with + and : as separators NAD+BE+++ becomes NAD+BE. Each pass cuts to i - 1
    ''' characters, which matches removing the last character because i starts at the length and
    ''' falls by one per removal; the caller's variable is shortened too, since the parameter is
    ''' ByRef.
    ''' </summary>
    Private Function RemoveTrailingSeperators(ByRef sString As String) As String
        Dim i As Integer

        For i = Len(sString) To 0 Step -1
            If Right(sString, 1) = sGroupSep Then
                sString = Left(sString, i - 1)
                ' Continue loop
            ElseIf Right(sString, 1) = sElementSep Then
                sString = Left(sString, i - 1)
                ' Continue loop

            ElseIf Right(sString, 1) = sSegmentSep Then
                sString = Left(sString, i - 1)
                ' Continue loop

            Else
                Exit For
            End If

        Next i

        RemoveTrailingSeperators = sString

    End Function

    ''' <summary>
    ''' Prefixes each separator character with the escape character. The escape character is doubled
    ''' first; if that came later, the escapes just inserted would be doubled as well. With ? as
    ''' escape and + as element separator, A+B becomes A?+B and A?B becomes A??B. A variable passed
    ''' in also holds the escaped text afterward, since the parameter is ByRef.
    ''' </summary>
    Private Function CheckForSeperators(ByRef sString As String) As String
        sString = Replace(sString, sEscape, sEscape & sEscape)
        sString = Replace(sString, sElementSep, sEscape & sElementSep)
        sString = Replace(sString, sGroupSep, sEscape & sGroupSep)
        sString = Replace(sString, sSegmentSep, sEscape & sSegmentSep)

        CheckForSeperators = sString
    End Function
End Class
