Option Compare Text
Option Strict Off
Option Explicit On

Imports LANGUAGECONSTANTS = vbBabel.BabelFiles.LANGUAGECONSTANTS

Partial Module bb_utils

	''' <summary>
	''' Keeps asking until a valid dd.mm.yyyy date is entered or the box is left empty. Every failed
	''' check shows its own message before the question is asked again.
	''' </summary>
	Function AskForDate(ByRef sDatetextInInputBox As String, _
	Optional ByRef bValidDateStated_ReturnValue As Boolean = False, _
	Optional ByRef sDefaultDate As String = "") As Date
		
		' Purpose     : To handle all questions about date in CBilled.
		' Parameters  : Text shown in inputbox.
		'               Returns True if a valid date was stated (OPTIONAL).
		'               Default date as string on format YYYYMMDD (OPTIONAL).
		
		Dim sAnswer As String
		Dim bGoodAnswer As Boolean
		Dim sDefaultValue As String
        Dim sMonth As String
        Dim sDay As String
        Dim sYear As String

        On Error GoTo ERR_Renamed
        Do While True
            ' An eight-character default is read as YYYYMMDD and offered as dd.mm.yyyy. Otherwise
            ' today's date is offered without zero padding, so day 5 shows as 5.
            If Len(Trim(sDefaultDate)) = 8 Then
                sDefaultDate = Trim(sDefaultDate)
                ' Default date is YYYYMMDD
                sDefaultValue = Right(sDefaultDate, 2) & "." & Mid(sDefaultDate, 5, 2) & "." & Left(sDefaultDate, 4)
            Else
                sDefaultValue = Trim(Str(Day(Now))) & "." & Trim(Str(Month(Now))) & "." & Trim(Str(Year(Now)))
            End If
            bGoodAnswer = True

            sAnswer = InputBox(LRSCommon(20030), sDatetextInInputBox, sDefaultValue)
            ' An empty answer, which Cancel also gives, returns the fixed date 1990-01-01 with the
            ' flag False. Callers must test the flag, not the date.
            If sAnswer = "" Then
                bGoodAnswer = False
                AskForDate = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
                bValidDateStated_ReturnValue = False
                Exit Do
            End If
            ' Exactly two dots are required. The day is everything before the first dot, the month
            ' is at most two characters after it, and the year is the last four characters, so a
            ' two-digit year fails the 2000 to 2099 check.
            If (Len(sAnswer) - Len(Replace(sAnswer, ".", "")) = 2) Then
                sDay = Left(sAnswer, InStr(sAnswer, ".") - 1)
                sMonth = Mid(sAnswer, InStr(sAnswer, ".") + 1, 2)
                If Right(sMonth, 1) = "." Then
                    sMonth = Left(sMonth, 1)
                End If
                sYear = Right(sAnswer, 4)
                If Val(sYear) < 2000 Or Val(sYear) > 2099 Then
                    MsgBox(LRSCommon(20032) & LRSCommon(20031), MsgBoxStyle.Information)
                    bGoodAnswer = False
                End If
                If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                    MsgBox(LRSCommon(20033) & LRSCommon(20031), MsgBoxStyle.Information)
                    bGoodAnswer = False
                End If
                If Val(sDay) < 1 Or Val(sDay) > 31 Then
                    MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                    bGoodAnswer = False
                End If
                If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                    If Val(sDay) > 30 Then
                        MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                        bGoodAnswer = False
                    End If
                End If
                If Val(sMonth) = 2 Then
                    If Val(sDay) > 29 Then
                        MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                        bGoodAnswer = False
                    End If
                End If

            Else
                MsgBox(LRSCommon(20035, "dd.mm.yyyy"), MsgBoxStyle.Information)
                bGoodAnswer = False
            End If
            If bGoodAnswer Then
                If Day(DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))) <> CInt(sDay) Then
                    MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                    bGoodAnswer = False
                End If
            End If
            If bGoodAnswer Then
                AskForDate = DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))
                bValidDateStated_ReturnValue = True
                Exit Do
            End If
        Loop
        On Error GoTo 0
        Exit Function

' Any runtime error, including a failed CInt, is raised again with source AskForDate and its
' original number and description.
ERR_Renamed:
        Err.Raise(Err.Number, "AskForDate", Err.Description)
    End Function
		''' <summary>
		''' Returns True only when no check set a message. Each failing check overwrites sMsg, so
		''' only the last failure is reported. A format other than the three handled leaves
		''' sSplitDate empty, so IsDate fails and the result is False.
		''' </summary>
		Function ValidateDate(ByRef sDate As String, ByRef sFormat As String, ByRef bShowErrorMessage As Boolean, Optional ByRef sErrorText As String = "", Optional ByRef dFirstValidDate As Date = #1/1/2000#, Optional ByRef dLastValidDate As Date = #12/31/2099#) As Boolean
        Dim sSplitDate As String = ""
        Dim sDay As String = "01"
        Dim sMonth As String = "01"
        Dim sYear As String = "2000"
        Dim sMsg As String = ""

        ' sDate and sFormat are ByRef, so the caller's variables are trimmed and upper-cased.
        sDate = Trim(sDate)
        sErrorText = ""
		sFormat = UCase(sFormat)

		'Be aware that numbers may be as short as 1 digit
        'Check valid number of characters
        sMsg = ""
        If sFormat = "DD.MM.YYYY" Then
            If (Len(sDate) - Len(Replace(sDate, ".", "")) = 2) Then
                sDay = Left(sDate, InStr(sDate, ".") - 1)
                sMonth = Mid(sDate, InStr(sDate, ".") + 1, 2)
                If Right(sMonth, 1) = "." Then
                    sMonth = Left(sMonth, 1)
                End If
                sYear = Right(sDate, 4)
                sSplitDate = PadLeft(sDay, 2, "0") & "." & PadLeft(sMonth, 2, "0") & "." & sYear
            Else
                sMsg = LRSCommon(20035, sFormat, sDate)
            End If
        ElseIf sFormat = "YYYY-MM-DD" Then
            If Not EmptyString(sDate) Then
                ' Only the length and the dash count are checked. The parts are cut at fixed
                ' positions wherever the dashes are.
                If sDate.Length = 10 Then
                    If (Len(sDate) - Len(Replace(sDate, "-", "")) = 2) Then
                        sDay = sDate.Substring(8, 2)
                        sMonth = sDate.Substring(5, 2)
                        sYear = sDate.Substring(0, 4)
                        sSplitDate = PadLeft(sDay, 2, "0") & "." & PadLeft(sMonth, 2, "0") & "." & sYear
                    Else
                        sMsg = LRSCommon(20035, sFormat, sDate)
                    End If
                Else
                    sMsg = LRSCommon(20035, sFormat, sDate)
                End If
            Else
                sMsg = LRSCommon(20035, sFormat, sDate)
            End If
        ElseIf sFormat = "YYYYMMDD" Then
            ' There is no digit check here. A non-numeric part fails the range checks or IsDate
            ' below.
            If Len(sDate) = 8 Then
                sDay = Right(sDate, 2)
                sMonth = Mid(sDate, 5, 2)
                sYear = Left(sDate, 4)
                sSplitDate = PadLeft(sDay, 2, "0") & "." & PadLeft(sMonth, 2, "0") & "." & sYear
            Else
                sMsg = LRSCommon(20035, sFormat)
            End If
        End If

		If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
            sMsg = LRSCommon(20033) & " " & sMonth
        End If
        If Val(sDay) < 1 Or Val(sDay) > 31 Then
            sMsg = LRSCommon(20034) & " " & sDay
        End If
        If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
            If Val(sDay) > 30 Then
                sMsg = LRSCommon(20034) & " " & sDay
            End If
        End If
        If Val(sMonth) = 2 Then
            If Val(sDay) > 29 Then
                sMsg = LRSCommon(20034) & " " & sDay
            End If
        End If
        If Not IsDate(sSplitDate) Then
            sMsg = LRSCommon(20036)
        End If
        ' By default, dates in the years 2000 to 2099 inclusive are accepted.
        If StringToDate(sYear & PadLeft(sMonth, 2, "0") & PadLeft(sDay, 2, "0")) < dFirstValidDate Then
            'Out of range
            sMsg = LRSCommon(20037)
        End If
        If StringToDate(sYear & PadLeft(sMonth, 2, "0") & PadLeft(sDay, 2, "0")) > dLastValidDate Then
            'Out of range
            sMsg = LRSCommon(20037)
        End If

        ' With bShowErrorMessage the message goes to a box and sErrorText stays empty. Otherwise
        ' the message is returned only in sErrorText.
        If Not EmptyString(sMsg) Then
            If bShowErrorMessage Then
                MsgBox(sMsg & vbCrLf & vbCrLf & LRSCommon(20038, sDate), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRSCommon(20036))
            Else
                sErrorText = sMsg & vbCrLf & vbCrLf & LRSCommon(20038, sDate)
            End If
            ValidateDate = False
        Else
            ValidateDate = True
        End If

    End Function	
		
		'First trying to figure out which bank has sent the file
		Function FindBankSenderInEDIFile(ByRef sEDIString As String, ByRef sImportFilename As String, ByRef bImport As Boolean, ByRef sFormat As String, ByRef sReturnEDIVersion As String, ByRef bReturnTransmittedFromFDByRJE As Boolean, ByRef sReturnCountry As String) As BabelFiles.Bank
			
			Dim lCounter, lPosition, lPosition2 As Integer
			Dim bFoundCode As Boolean
			Dim iNoOfPluses As Short
			Dim sNextSingleChar As String
			Dim sChar As String
			Dim sSender As Object
			Dim sSenderShort As String
			Dim eBank, eTempBank As BabelFiles.Bank
			Dim sFoundBank As String
			Dim sUNABuffer As String
			
			sSender = ""
			
			If bImport Then
				' Line breaks are also removed from the caller's string, since it is passed ByRef,
				' so later positions count only segment text.
				sEDIString = Replace(sEDIString, Chr(13), "")
				sEDIString = Replace(sEDIString, Chr(10), "")
				
				lCounter = InStr(1, sEDIString, "UNH", CompareMethod.Text)
				' The version is the character after the message type and its separator, plus the
				' three characters two places further on. PAYMUL:D:96A:UN gives D96A.
				lCounter = InStr(lCounter, sEDIString, sFormat, CompareMethod.Text)
				
				'We will find the EDIVersion, and copies it to sender
				sReturnEDIVersion = Mid(sEDIString, lCounter + Len(sFormat) + 1, 1)
				sReturnEDIVersion = Trim(sReturnEDIVersion) & Trim(Mid(sEDIString, lCounter + Len(sFormat) + 3, 3))
				
				lPosition = lCounter 'Finger to be used after finding one o the senders we are interested in
				
				'Remember the LrE Seperator as we might need it to find the Senders' name
				If Left(sEDIString, 3) = "UNA" Then 'Only one seperator used
					sUNABuffer = Mid(sEDIString, 4, 1)
					sNextSingleChar = Mid(sEDIString, 5, 1)
				Else
					sUNABuffer = ":"
					sNextSingleChar = "+"
				End If
				
				'Find the sender ID.
				'The senders' name is the field nr 2 of segment UNB
				'Find the start of UNB, then start at character 1 to the number of
				'seperator found
				lCounter = InStr(1, sEDIString, "UNB", CompareMethod.Text)
				lPosition2 = 1
				iNoOfPluses = 0
				bFoundCode = False
				
				' Counts element separators from just after the U of UNB. It stops on the second
				' one, which comes before the interchange sender, or at the end of the string if
				' there are fewer than two.
				Do Until bFoundCode
					
					'If the character found is a plus, add one to iNoOfPluses
					If lCounter + lPosition2 > Len(sEDIString) Then
						bFoundCode = True
					ElseIf Mid(sEDIString, lCounter + lPosition2, 1) = sNextSingleChar Then
						iNoOfPluses = iNoOfPluses + 1
						If iNoOfPluses = 2 Then
							bFoundCode = True
						Else
							lPosition2 = lPosition2 + 1
						End If
					Else
						lPosition2 = lPosition2 + 1
					End If
				Loop 
				'Now we know how far in the string we have to go to find the sender_ID
				lCounter = lCounter + lPosition2 'Start here, and keep reading sigle characters,
				'until you reach sUNABuffer or sNextSingleChar
				
				lPosition2 = 1
				bFoundCode = False

                ' Reads the sender up to the next component or element separator, so the qualifier
                ' is dropped. For UNB+UNOC:3+00810506482:14+ the sender is 00810506482. An empty
                ' result falls to Case Else.
                Do Until bFoundCode
                    sChar = Mid(sEDIString, lCounter + lPosition2, 1)
                    If sChar <> "" And sChar <> sUNABuffer And sChar <> sNextSingleChar Then
                        sSender = sSender & sChar
                        lPosition2 = lPosition2 + 1
                    Else
                        bFoundCode = True
                    End If
                Loop
						
				' Option Compare Text makes these sender matches case-insensitive.
				Select Case sSender
					
					' This sender is shared, so the BGM document name code after the UNH message
					' decides the bank. 435 gives BBS, 455 gives ZenmeTro, and anything else raises
					' error 15002.
					Case "00810506482"
						lPosition = InStr(lPosition, sEDIString, "BGM", CompareMethod.Text)
						If Mid(sEDIString, lPosition, 3) = "BGM" Then
							Select Case Mid(sEDIString, lPosition + 4, 3)
								Case "435" 'BBS
									sFoundBank = "BBS"
									eBank = BabelFiles.Bank.BBS
								Case "455" 'ZENMETRO
									lPosition = InStr(1, sEDIString, "UNOC", CompareMethod.Text)
									sFoundBank = "ZENMETRO"
									eBank = BabelFiles.Bank.ZenmeTro
								Case Else
									eBank = BabelFiles.Bank.No_Bank_Specified
									Err.Raise(-2147206502, , LRS(15002, sSender))
							End Select
						Else
							eBank = BabelFiles.Bank.No_Bank_Specified
							Err.Raise(-2147206502, , LRS(15002, sSender))
						End If
					Case "012" 'Fellesdata or Kredittkassen
						sFoundBank = "FD"
                        eBank = BabelFiles.Bank.Fellesdata

                        'Find out if transmitted by RJE (Fellesdata)
                        If Len(sEDIString) > 80 Then
							If InStr(12, sEDIString, "'") = Len(Trim(Left(sEDIString, 80))) Then
								bReturnTransmittedFromFDByRJE = True
							End If
						End If
						
					Case "00008080"
						sFoundBank = "BBS"
                        eBank = BabelFiles.Bank.BBS

                    Case "NDEANOKKXXX"
                        ' Sender of files from Miderel Norway
                        sFoundBank = "Nord"
                        eBank = BabelFiles.Bank.Miderel_NO

                    Case "5790000243440" ' Danske Bank, Norway
                        sFoundBank = "DBNO"
                        eBank = BabelFiles.Bank.Danske_Bank_NO

                    Case "XIANNOKKXXX"
                        sFoundBank = "BBS"
                        eBank = BabelFiles.Bank.BBS

                    ' These senders set format, version and country themselves and leave eBank
                    ' unset.
                    Case "107388520701"
                        sFormat = "PAYMUL"
                        sReturnEDIVersion = "FPOAAB2912"
                        sReturnCountry = "DE"
                        sFoundBank = "MELVENIX"
                        eTempBank = BabelFiles.Bank.No_Bank_Specified
                    Case "Tornevel Mellelio A/S"
                        sFormat = "PAYMUL"
                        sReturnEDIVersion = "D96A"
                        sFoundBank = "TORNEVEL"
                        sReturnCountry = "DK"
                        eTempBank = BabelFiles.Bank.No_Bank_Specified
                    Case "5790000706815", "PRITERIO TRAVELS INTERNATIONAL" 'Sender or interchange sender
                        sFormat = "PAYMUL"
                        sReturnEDIVersion = "D96A"
                        sFoundBank = "Obberia"
                        sReturnCountry = "DK"
                        eTempBank = BabelFiles.Bank.No_Bank_Specified

                    Case "KRAFT FOODS"
                        sFormat = "PAYMUL"
                        sReturnEDIVersion = "D96A"
                        sFoundBank = "DKCUST"
                        sReturnCountry = "DK"
                        eTempBank = BabelFiles.Bank.No_Bank_Specified

                    Case "DNBANOKK"
                        ' ZenmeTro Norway send CREMUL by Febia, VERSION: INPS05
                        If InStr(sEDIString, "CREMUL:D:96A:UN:INPS05", CompareMethod.Text) > 0 Then
                            sFoundBank = "DNBNORINPS"
                            eBank = BabelFiles.Bank.ZenmeTro
                        End If

                    Case Else
                        eBank = BabelFiles.Bank.No_Bank_Specified
                        sFoundBank = sSender

                End Select

                If eTempBank > 0 Then
                    ' A differing bank is accepted only for the ZenmeTro/BBS and DnBNOR_SE/ZenmeTro pairs.
                    ' Any other combination raises error 15091, with the import file name put in
                    ' place of %3.
                    If eTempBank <> eBank Then
                        If eTempBank = BabelFiles.Bank.ZenmeTro And eBank = BabelFiles.Bank.BBS Then
                            eTempBank = BabelFiles.Bank.BBS
                        ElseIf eTempBank = BabelFiles.Bank.DnBNOR_SE And eBank = BabelFiles.Bank.ZenmeTro Then
                            sFoundBank = "ZENMETRO"
                            sReturnCountry = "NO"
                            eBank = BabelFiles.Bank.DnBNOR_SE
                        Else
                            'Changed to check on filename in error test
                            Err.Raise(-2147206413, "FindMappingFileName", Replace(LRS(15091, GetEnumBank(eTempBank), GetEnumBank(eBank)), "%3", sImportFilename))
                        End If
                    Else
                        'No action

                    End If
                Else
                    eTempBank = eBank
                End If
            Else
                Select Case eTempBank
                    Case BabelFiles.Bank.No_Bank_Specified
                        'Use BBS as dummy, seperator is the same
                        sFoundBank = "BBS"
                    Case BabelFiles.Bank.A_Norwegian_bank
                        'Use BBS as dummy, seperator is the same
                        sFoundBank = "BBS"
                    Case BabelFiles.Bank.ZenmeTro
                        sFoundBank = "ZENMETRO"
                    Case BabelFiles.Bank.DnBNOR_SE
                        sFoundBank = "ZENMETRO"
                        sReturnCountry = "SE"
                    Case BabelFiles.Bank.Miderel_NO
                        sFoundBank = "CBK"
                    Case BabelFiles.Bank.Valrobex_NOR
                        sFoundBank = "NOR"
                    Case BabelFiles.Bank.BBS
                        sFoundBank = "BBS"
                    Case BabelFiles.Bank.Danske_Bank_NO
                        sFoundBank = "DBNO"
                    Case BabelFiles.Bank.SEB_NO
                        sFoundBank = "SEBNO"
                    Case Else
                        Err.Raise(-2147206502, , LRS(15002, sSender))
                End Select
            End If

            FindBankSenderInEDIFile = eBank

        End Function


		''' <summary>
		''' The mask and the string must have equal length, so an empty string matches an empty
		''' mask. A $ position accepts any character.
		''' </summary>
		Function ValidateKIDMAsk(ByRef sStringToValidate As String, ByRef sMask As String) As Boolean
			
			' Purpose     : Checks if sStringToValidate is formatted according to mask
			' Input       : sStringToValidate - that string we are testing
			'               sMask -
			'                       # is for numbers
			'                       $ is for text or numbers
			'                       --, /, -, etc. is to be present in string
			' Output      : True if yes - false if no
			Dim iCounter As Integer
			Dim iMaskDigits, iLen As Short
			Dim sMaskChar As String
			
			'Check length of sStringToValidate and length of
			'Mask. They must be the same
			
			iLen = Len(sStringToValidate)
			' iMaskDigits counts the mask characters other than # and $. When there are none, the
			' literal check is skipped.
			iMaskDigits = Len(Replace(Replace(sMask, "#", ""), "$", ""))
			If Len(sMask) <> iLen Then
				ValidateKIDMAsk = False
				Exit Function
			End If
			
			If iMaskDigits > 0 Then
				For iCounter = 1 To iLen
					' Check legal characters
					sMaskChar = Mid(sMask, iCounter, 1)
					If InStr("$#", sMaskChar) = 0 Then
						'Must be an exact match
						If Mid(sStringToValidate, iCounter, 1) <> sMaskChar Then
							ValidateKIDMAsk = False
							Exit Function
						End If
					End If
				Next iCounter
			End If
			
			' The last position, the check digit, stays untested: a modulus 11 check digit may be "-".
			For iCounter = 1 To iLen - 1
				'Check numbers
				If Mid(sMask, iCounter, 1) = "#" Then
					If Not IsNumeric(Mid(sStringToValidate, iCounter, 1)) Then
						ValidateKIDMAsk = False
						Exit Function
					End If
				End If
			Next iCounter
			ValidateKIDMAsk = True
		End Function
End Module
