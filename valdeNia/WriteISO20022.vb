' Picks an ISO 20022 writer for an export, first by file type and then by bank or by the sSpecial
' text, and returns that writer's result. The module-level fields are set before any writer is
' called, so they hold those values for the whole call. The Option Compare Text line makes every =
' string test in this file ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports Microsoft.VisualBasic

Partial Module WriteISO20022

    ' Application built variables for use through the ExportVB shell sub
    Dim eControlLevel As valdeNia.BabelFiles.ControlLevel

    Dim oBabel As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    Dim oFreetext As Freetext
    Dim oFilesetup As FileSetup
    Dim oClient As Client
    Dim oAccount As Account
    Dim eExportBank As BabelFiles.Bank
    ''' <summary>
    ''' The bounds are upper indices, so (5, 0) gives 6 rows by 1 column.
    ''' </summary>
    Dim aErrorArray(,) As String = New String(5, 0) {}
    Dim bUsefrmCorrect As Boolean = True
    Dim aValidationError As New ArrayList
    Dim bValidationErrorExists As Boolean = False
    Dim bValidationWarningExists As Boolean = False
    Dim oSchemaValidation As SchemaValidation = Nothing

    ''' <summary>
    ''' Every argument is ByRef, so a writer that changes one changes the caller's variable too.
    ''' Whatever the writer returns becomes this function's result. The one explicit failure is the
    ''' exception thrown for an unsupported Pain.001 bank, and it reaches the caller instead of a
    ''' False result.
    ''' </summary>
    Public Function WriteISO_20022(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As valdeNia.BabelFiles.Bank, ByRef iExportFormat As valdeNia.BabelFiles.FileType) As Boolean

        ' This default survives only when no branch below calls a writer. That happens for a file
        ' type with no Case, which returns True without writing a file.
        WriteISO_20022 = True

        ' This value and eExportBank are set before the Select below, so they are in place before
        ' any writer runs.
        eControlLevel = BabelFiles.ControlLevel.NormalControl

        ' Don't let frmValidate -sub do control after the import, we do it here ourself
        bUsefrmCorrect = False

        eExportBank = eBank
        ' The outer Select chooses the message family, Pain.001, Pain.002, Camt.054, Camt.054 Bama
        ' or Camt.053. The inner Selects choose the writer within that family.
        Select Case iExportFormat

            Case valdeNia.BabelFiles.FileType.Pain001

                ' Have not yet set which Pain-format in every case - all are copied from DnBNOR_Pain.001.001.03
                Select Case eBank
                    ' Each bank in this list, the next Case, the Miderel_CorporateAccess group and
                    ' any Danske bank in Case Else all go to the same SEB Pain.001.001.03 writer.
                    ' Only DnBNOR_D, DnBNOR_INPS, Svenska_Valvoro and Miderel_eGateway get their
                    ' own writer.
                    Case BabelFiles.Bank.Citibank, BabelFiles.Bank.Ing_Bank_NL, BabelFiles.Bank.BankOfCyprus, BabelFiles.Bank.ZENMETRO_FI, BabelFiles.Bank.UBS_Bank_Switzerland, BabelFiles.Bank.DnBNOR_SE, BabelFiles.Bank.ZenmeTro, BabelFiles.Bank.Valvoro, BabelFiles.Bank.Danske_Bank_NO, BabelFiles.Bank.Sparebank1, BabelFiles.Bank.Swedbank, BabelFiles.Bank.BITS_NorwegianStandard, BabelFiles.Bank.HSBC_SG

                        WriteISO_20022 = WriteISO_20022SEB_Pain_001_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case BabelFiles.Bank.SEB_Finland, BabelFiles.Bank.JyskeBank, BabelFiles.Bank.SEB_SE, BabelFiles.Bank.SEB_NO, BabelFiles.Bank.BBS

                        WriteISO_20022 = WriteISO_20022SEB_Pain_001_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case BabelFiles.Bank.DnBNOR_D

                        '10.01.2014 - Combination of ISO20022 and need for 8 digits accounts in Germany, for sending to staff
                        WriteISO_20022 = WriteISO_20022ZenmeTro(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case BabelFiles.Bank.DnBNOR_INPS

                        WriteISO_20022 = WriteISO_ZenmeTro_INPS_Pain_001_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case BabelFiles.Bank.Svenska_Valvoro

                        WriteISO_20022 = WriteISO_20022Valvoro(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case BabelFiles.Bank.Miderel_eGateway

                        WriteISO_20022 = WriteISO_NordeaeGateway_Pain_001_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case BabelFiles.Bank.Miderel_CorporateAccess, BabelFiles.Bank.Miderel_DK, BabelFiles.Bank.Miderel_NO
                        WriteISO_20022 = WriteISO_20022SEB_Pain_001_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)
                    Case Else

                        ' A bank not named above is exported only when IsDanskeBank accepts it.
                        ' Any other bank throws, and no file is written for it.
                        If IsDanskeBank(eBank) Then
                            WriteISO_20022 = WriteISO_20022SEB_Pain_001_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)
                        Else

                            '15156=No validation-function for %1.
                            Throw New Exception(LRS(15156, GetEnumBank(eBank), Nothing, Nothing))
                        End If
                End Select

            ' Both branches call the same writer, so every bank gets the Pain.002.001.03 writer.
            Case BabelFiles.FileType.Pain002

                Select Case eBank

                    Case BabelFiles.Bank.Miderel_eGateway
                        WriteISO_20022 = WriteISO_Pain_002_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case Else
                        WriteISO_20022 = WriteISO_Pain_002_001_03(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                End Select

            ' As with Pain.002, both branches call one writer, so ZenmeTro and all other banks get
            ' the same Camt.054.001.02 output.
            Case BabelFiles.FileType.Camt054

                Select Case eBank

                    Case BabelFiles.Bank.ZenmeTro
                        WriteISO_20022 = WriteISO_CAMT_054_001_02(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                    Case Else
                        WriteISO_20022 = WriteISO_CAMT_054_001_02(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

                End Select

            Case BabelFiles.FileType.Camt054_Bama
                ' The inner Select is skipped here, so this writer is used whatever the bank.
                WriteISO_20022 = WriteBAMA_CAMT_054_001_02(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)

            Case BabelFiles.FileType.Camt053

                ' sSpecial must not be Nothing, or ToUpper throws. Only these two values choose
                ' the Galrivel writer, and every other value uses the standard Camt.053 writer.
                If sSpecial.ToUpper = "GALRIVEL_OY_KTL" Or sSpecial.ToUpper = "GALRIVEL_OY" Then
                    ' Because of Option Compare Text, this test would match these two values in
                    ' any letter case even without ToUpper. For example, "galrivel_oy" picks this
                    ' writer.
                    WriteISO_20022 = WriteISO_CAMT_053_001_02_Galrivel(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank)
                Else
                    ' Only this call passes two more arguments, False and Nothing, after eBank.
                    WriteISO_20022 = WriteISO_CAMT_053_001_02(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank, False, Nothing)
                End If

        End Select

    End Function

End Module
