' Sets up the state for writing EDI export output from an imported BabelFiles collection. Init
' stores the import collection, file setup numbers, export format and filter values. It loads
' Parameter.xml and the mapping file, opens the output text stream, and initialises the tag
' settings with the mapping document. The fields for the current file, batch, payment and invoice
' objects, their indexes, the separators, and the UNH, LIN, SEQ and segment counters are shared
' across the partial class. oFile is opened only in Init.
Option Strict Off
Option Explicit On

Imports MSXML2


<System.Runtime.InteropServices.ProgId("CAppAdmExport_NET.CAppAdmExport")>
Partial Public Class CAppAdmExport
	
	' For å få alle objekter med
    Private oBabelFiles As BabelFiles
	Private oBabelFile As BabelFile
	Private oBatch As Batch
	Private oPayment As Payment
	Private oInvoice As Invoice
	Private lBabelFileIndex As Integer
	Private lBatchIndex As Integer
	Private lPaymentIndex As Integer
	Private lInvoiceIndex As Integer
	
	Private iFilesetupOut As Short 'Used in Bankstructure 2
	Private iFilenameInNo As Short
	Private sEDIFormat As String
	Private bCreateNewLIN As Boolean
	Private sFileName As String
	Private oFs As Scripting.FileSystemObject
    Private oFile As Scripting.TextStream
	
	Private sSegmentSep As String
	Private sElementSep As String
	Private sGroupSep As String
	Private sEscape As String
	Private sDecimalSep As String
	Private sSegmentLen As String
	
	Private lUNHCounter As Integer
	Private lLINCounter As Integer
	Private lSEQCounter As Integer
	Private lSegmentCounter As Integer
	
	Private bJustWarning As Boolean
	
	Private bRaiseValidationError As Boolean
	Private eReceivingBank As BabelFiles.Bank
	
	Private sSpecial As String
	
	Private bWriteWithoutCrLf As Boolean
	
	Private sI_AccountToBeExported As String
	Private sClientNoToBeExported As String
    Private sDnBNOR_INPSString As String
	
	' We'll store the entire mapping doc
	Private Const E_Info As Short = 0
	Private Const I_Info As Short = 1
	Private Const CorrBank As Short = 2


    Friend Function Init(ByRef oImportObject As BabelFiles, ByRef iFileOutID As Short, ByRef iFilenameInNumber As Short, ByRef sFilenameOut As String, ByRef sMappingFile As String, ByRef sTagSettingsFile As String, ByRef sExportFormat As String, ByRef sTreatSpecial As String, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        ' Any runtime error in the loads or file opens jumps to ERR_Init, so Init returns False
        ' instead of raising.
        On Error GoTo ERR_Init
        oBabelFiles = oImportObject
        iFilesetupOut = iFileOutID
        iFilenameInNo = iFilenameInNumber
		sEDIFormat = sExportFormat
		
		bRaiseValidationError = False
		
		sFileName = sFilenameOut
		oFs = New Scripting.FileSystemObject

        xmlParameterDoc.load(My.Application.Info.DirectoryPath & "\Parameter.xml")

        ' When the first imported file is Swedbank_SUS, the output file is overwritten. Otherwise,
        ' including when the collection is empty, output is appended to any existing file, which
        ' is created if missing.
        If oBabelFiles.Count > 0 Then
            If oBabelFiles(1).ImportFormat = BabelFiles.FileType.Swedbank_SUS Then
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)
            Else
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            End If

        Else
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
        End If

        xmlMapDoc.load(sMappingFile)

        ' If the tag settings fail to initialise, execution falls through to ERR_Init and Init
        ' returns False.
        If Not mrEDISettingsExport.Init(sTagSettingsFile) Then

        Else
            mrEDISettingsExport.MapDoc = xmlMapDoc
            sSpecial = sTreatSpecial
			
			If oBabelFiles.Count > 0 Then
				If oBabelFiles(1).ImportFormat = BabelFiles.FileType.Swedbank_SUS Then
					If Not vb_Utils.EmptyString(sSpecial) Then
						' For Swedbank_SUS input, a special value longer than 12 characters is
						' moved into sBackupPath and sSpecial is cleared. A value of 12 characters
						' or fewer stays in sSpecial.
						If sSpecial.Length > 12 Then
							sBackupPath = sSpecial
							sSpecial = ""
						End If
					End If
				End If
			End If
			
			sI_AccountToBeExported = sI_Account
			sClientNoToBeExported = sClientNo
			
			Return True
			
		End If
		
' Both the error handler and a failed tag settings initialisation end here.
ERR_Init: 
		' shouldn't happen
		Return False
		
	End Function
	
End Class
