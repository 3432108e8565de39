' Anonymizes ISO 20022 XML files using a mapping document that lists, per message family, the
' XPath of each sensitive field, a default replacement value and optional original-to-new
' substitutions. The user picks one or more files, and each file's detected format selects the
' Camt.053, Camt.054 or Pain.001 section of the mapping. Every active tag's XPath is run against
' the loaded file and each matching element's text is overwritten. The result is saved beside the
' source with "_Anonymized" inserted before the extension. The first exception stops the whole
' batch and is shown in a message box.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Collections.Generic
Imports Scripting
Imports System.Text
Imports System.IO

Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    Private Sub mnuAnonymizeISO20022_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAnonymizeISO20022.Click
        ' Retrieve xml-file for anonymization. It contains the XPath for every field
        ' in ISO20022 files that may contain confidential information.
        Dim encoding As Encoding = New UTF8Encoding(False)
        Dim sNewFilename As String = ""
        Dim bAtLeastOne As Boolean = False
        Dim oMapPostXDoc As New System.Xml.XmlDocument
        Dim oMapPostXNodes As System.Xml.XmlNodeList = Nothing
        Dim oPayCodeNode As System.Xml.XmlNode
        Dim oMatchingCodeNodes As System.Xml.XmlNodeList
        Dim oMapPostXNodes2 As System.Xml.XmlNodeList
        Dim i As Integer = 0
        Dim iFormat_ID As valdeNia.BabelFiles.FileType
        Dim oNode As System.Xml.XmlNode

        Dim oIso20022Xml As System.Xml.XmlDocument = Nothing
        Dim oNsMngr As System.Xml.XmlNamespaceManager = Nothing
        Dim oFs As New Scripting.FileSystemObject
        Dim sXPath, sDefault, sOriginal, sNew As String
        Dim oOrgNew As New Dictionary(Of String, String)
        Dim oTagNode As System.Xml.XmlNode

        Try
            ' Both branches load the same mapping file from the Mapping folder under the
            ' application directory, and a missing file aborts before any file picker is shown.
            If vb_Utils.RunTime Then
                If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\AnonymizeISO20022.xml") = False Then
                    Throw New Exception("mnuAnonymizeISO20022 - Kan ikke finne filen " & My.Application.Info.DirectoryPath & "\Mapping\AnonymizeISO20022.xml, " & vbCrLf & _
                                        "som benyttes til anonymisering av ISO20022-filer.")
                End If
                oMapPostXDoc.Load(My.Application.Info.DirectoryPath & "\Mapping\AnonymizeISO20022.xml")
            Else
                If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\AnonymizeISO20022.xml") = False Then
                    Throw New Exception("mnuAnonymizeISO20022 - Kan ikke finne filen " & My.Application.Info.DirectoryPath & "\Mapping\AnonymizeISO20022.xml" & vbCrLf & _
                                        "som benyttes til anonymisering av ISO20022-filer.")
                End If
                oMapPostXDoc.Load(My.Application.Info.DirectoryPath & "\Mapping\AnonymizeISO20022.xml")
            End If

            ' Read all ISO20022-files, get XPaths of fields to be anonymized and save anonymized file
            Dim sAllNames() As String = vb_Utils.Filenamepicker(dlgFileNameOpen, True, "", "", "")
            ' If nothing is selected, no file is processed and no message appears.
            If vb_Utils.Array_IsEmpty(sAllNames) = False Then
                For i = 0 To UBound(sAllNames)

                    ' The detected format only chooses the mapping section; the Telepay2 type
                    ' shares the Camt.054 section and the Finland SEPA type shares the Camt.053
                    ' section.
                    iFormat_ID = bb_utils.DetectFileFormat(sAllNames(i), True, "")

                    Select Case iFormat_ID
                        Case valdeNia.BabelFiles.FileType.Camt053, valdeNia.BabelFiles.FileType.Finland_Sepa, valdeNia.BabelFiles.FileType.Camt053_Incoming

                            oMapPostXNodes = Nothing
                            ' The XPath compares the Active attribute as an exact string, so only
                            ' tags with the value 'True' in that casing are applied.
                            oMapPostXNodes = oMapPostXDoc.SelectNodes("/Document/Camt.053/Tag[@Active='True']" _
                                                )
                        Case valdeNia.BabelFiles.FileType.Camt054, valdeNia.BabelFiles.FileType.DnBNOR_Innbetalingsservice_Telepay2, valdeNia.BabelFiles.FileType.Camt054_Incoming

                            oMapPostXNodes = Nothing
                            oMapPostXNodes = oMapPostXDoc.SelectNodes("/Document/Camt.054/Tag[@Active='True']" _
                                                )

                        Case valdeNia.BabelFiles.FileType.Pain001

                            oMapPostXNodes = Nothing
                            oMapPostXNodes = oMapPostXDoc.SelectNodes("/Document/Pain.001/Tag[@Active='True']" _
                                                )
                        Case Else
                            ' No mapping section for this format; the file is not read or saved
                            oMapPostXNodes = Nothing
                            Continue For
                    End Select

                    oIso20022Xml = New System.Xml.XmlDocument()
                    oIso20022Xml.Load(sAllNames(i))
                    oNsMngr = New System.Xml.XmlNamespaceManager(oIso20022Xml.NameTable)
                    ' The root element's namespace is bound to the prefix ISO, so mapping XPaths
                    ' must write elements as ISO:Name to match namespaced ISO 20022 content.
                    oNsMngr.AddNamespace("ISO", oIso20022Xml.DocumentElement.NamespaceURI)

                    For Each oTagNode In oMapPostXNodes

                        ' Each Tag needs Value and Default children; if either is missing,
                        ' SelectSingleNode returns Nothing and the exception ends the batch
                        ' through the Catch.
                        oNode = oTagNode.SelectSingleNode("Value")
                        sXPath = oNode.InnerText

                        oNode = oTagNode.SelectSingleNode("Default")
                        sDefault = oNode.InnerText

                        oMatchingCodeNodes = oTagNode.SelectNodes("Match")

                        ' The dictionary is shared across tags and cleared here so that one tag's
                        ' substitutions never apply to another tag's XPath.
                        oOrgNew.Clear()
                        For Each oPayCodeNode In oMatchingCodeNodes
                            sOriginal = ""
                            sNew = ""

                            sOriginal = bb_utils.GetInnerText(oPayCodeNode, "Original", oNsMngr)
                            sNew = bb_utils.GetInnerText(oPayCodeNode, "New", oNsMngr)

                            ' Pairs with an empty side are ignored, and a repeated Original keeps
                            ' its first New value.
                            If vb_Utils.EmptyString(sOriginal) = False And vb_Utils.EmptyString(sNew) = False Then
                                If oOrgNew.ContainsKey(sOriginal) = False Then
                                    oOrgNew.Add(sOriginal, sNew)
                                End If
                            End If

                        Next oPayCodeNode

                        ' Select all elements which should be anonymized
                        oMapPostXNodes2 = Nothing
                        oMapPostXNodes2 = oIso20022Xml.SelectNodes(sXPath, oNsMngr)

                        ' Replace content of element if it is found in the list of original values, otherwise use the default value
                        For Each oNode In oMapPostXNodes2
                            ' The whole inner text must match exactly. For example, with a Match
                            ' of Original "NO12" and New "NO99", an element holding "NO12" becomes
                            ' "NO99", while "NO13" gets the Default. Setting InnerText replaces
                            ' any child elements as well.
                            If oOrgNew.ContainsKey(oNode.InnerText) Then
                                oNode.InnerText = oOrgNew.Item(oNode.InnerText)
                            Else
                                oNode.InnerText = sDefault
                            End If
                        Next oNode

                    Next oTagNode

                    ' Save anonymized xml-file
                    If InStrRev(sAllNames(i), ".") > InStrRev(sAllNames(i), "\") Then
                        ' A dot after the last backslash marks an extension, so "C:\in\file.xml"
                        ' becomes "C:\in\file_Anonymized.xml".
                        sNewFilename = Mid(sAllNames(i), 1, InStrRev(sAllNames(i), ".") - 1) & "_Anonymized" & Mid(sAllNames(i), InStrRev(sAllNames(i), "."))
                    Else
                        ' Without such a dot, as in "C:\in.dir\file", the suffix is appended to
                        ' give "C:\in.dir\file_Anonymized".
                        sNewFilename = sAllNames(i) & "_Anonymized"
                    End If
                    ' Passing False overwrites an existing anonymized file. The UTF8Encoding
                    ' created above writes no byte order mark, and OuterXml keeps any XML
                    ' declaration from the source.
                    Using sw As New StreamWriter(sNewFilename, False, encoding)

                        sw.Write(oIso20022Xml.OuterXml)
                        sw.Close()

                    End Using

                    ' This is set only after a save, so files skipped for an unsupported format do
                    ' not trigger the completion message.
                    bAtLeastOne = True
                Next i

            End If

            If bAtLeastOne Then
                ' The message names the folder of the first picked file, which is also the folder
                ' of every file when the picker returns one selection.
                MsgBox(LRS(62103, Path.GetDirectoryName(sAllNames(0)), Nothing, Nothing), MsgBoxStyle.Information)
            End If

        Catch ex As Exception
            ' Files saved before the failure stay on disk, and the remaining selected files are
            ' not processed.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            If Not oIso20022Xml Is Nothing Then
                oIso20022Xml = Nothing
            End If
            If Not oNsMngr Is Nothing Then
                oNsMngr = Nothing
            End If
        End Try

    End Sub
End Class
