Imports System.IO
Imports ElnetoShared
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Namespace SaveAsPDFShared
    ''' <summary>
    ''' Saves mail as PDF files: the mail is written as text, opened in Word and exported as PDF. One
    ''' Word application serves the manager's life and is quit in Dispose.
    ''' </summary>
    Public Class CSaveManager
        Implements IDisposable

        ''' <summary>
        ''' Raised before each mail is written, with the PDF's file name.
        ''' </summary>
        Public Event Progress(ByVal workingOnFilename As String)

        Public OutlookApplication As Outlook.Application
        Private m_wordApp As Word.Application

        ''' <summary>
        ''' The PDF's file name without ".pdf": the AutomaticRenameKeywords with their keywords filled
        ''' in when AutomaticRename is on, else the subject; safe for a file name.
        ''' </summary>
        Public Function PreparePDFFileName(ByVal msg As Outlook.MailItem) As String
            Dim fileName As String = msg.Subject
            Dim automaticRename As Integer = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefAutomaticRename, "0")
            If automaticRename Then
                Dim dateFormat As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefAutomaticRenameDateTimeFormat, "yyyy-MM-dd HH:mm")
                fileName = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefAutomaticRenameKeywords, "<subject>")
                fileName = fileName.Replace("<subject>", msg.Subject).Replace("<sender name>", msg.SenderName).Replace("<received date>", msg.ReceivedTime.ToString(dateFormat))
            End If
            Return MakeValidPath(fileName).Replace("\", "-")
        End Function

        ''' <summary>
        ''' Returns the full path of the PDF written, or "" when the save failed.
        ''' </summary>
        Public Function SaveEmailAsPDF(ByVal msg As Outlook.MailItem) As String
            Dim appTitle As String = CYSUtil.YSUtil_GetAppTitle()
            Dim textFile As String = Path.GetTempFileName()
            Try
                ' The save prompts leave the chosen folders and file name in the settings; they are
                ' taken only for the save that the button prompted for (m_promptToSave and
                ' m_promptToSaveAttachments, set right before it), so a later automatic save does not.
                Dim folder As String = If(m_promptToSave, GetSetting(appTitle, m_section, "UserSelectedSaveFolder", ""), "")
                Dim fileName As String = If(m_promptToSave, GetSetting(appTitle, m_section, "UserSelectedSaveFilename", ""), "")
                Dim attachmentsFolder As String = If(m_promptToSaveAttachments, GetSetting(appTitle, m_section, "UserSelectedSaveFolderAttachements", ""), "")
                m_promptToSave = 0
                m_promptToSaveAttachments = 0
                If folder = "" Then
                    folder = GetSetting(appTitle, m_section, m_prefSavePath, "")
                    ' "\\Mailbox - Name\Inbox\Sub": the mailbox, then its folders.
                    Dim outlookFolders As String() = msg.Parent.FolderPath.TrimStart("\"c).Split("\"c)
                    Dim includeMailboxName As Integer = GetSetting(appTitle, m_section, m_prefIncludeMailboxName, "0")
                    If includeMailboxName Then folder = Path.Combine(folder, MakeValidPath(outlookFolders(0)))
                    Dim imitateOutlookFolders As Integer = GetSetting(appTitle, m_section, m_prefImitateOutlookFolders, "0")
                    If imitateOutlookFolders Then
                        For Each outlookFolder In outlookFolders.Skip(1)
                            folder = Path.Combine(folder, MakeValidPath(outlookFolder))
                        Next
                    End If
                    fileName = PreparePDFFileName(msg) & ".pdf"
                End If
                Dim pdfFile As String = Path.Combine(folder, fileName)
                Directory.CreateDirectory(folder)

                RaiseEvent Progress(fileName)
                msg.SaveAs(textFile, Outlook.OlSaveAsType.olTXT)
                If m_wordApp Is Nothing Then m_wordApp = New Word.Application()
                Dim doc As Word.Document = m_wordApp.Documents.Open(textFile)
                doc.ExportAsFixedFormat(pdfFile, Word.WdExportFormat.wdExportFormatPDF)
                doc.Close(False)

                Dim saveAttachmentsWanted As Integer = GetSetting(appTitle, m_section, m_prefSaveAttachmentsWanted, "0")
                If saveAttachmentsWanted Then
                    If attachmentsFolder = "" Then attachmentsFolder = GetSetting(appTitle, m_section, m_prefAttachmentsSavePath, "")
                    If attachmentsFolder = "" Then attachmentsFolder = folder
                    Directory.CreateDirectory(attachmentsFolder)
                    For i = 1 To msg.Attachments.Count
                        msg.Attachments.Item(i).SaveAsFile(Path.Combine(attachmentsFolder, MakeValidPath(msg.Attachments.Item(i).FileName)))
                    Next
                End If
                Return pdfFile
            Catch ex As Exception
                WriteToLog("SaveEmailAsPDF", "Failed to save '" & msg.Subject & "' as PDF: " & ex.Message)
                Return ""
            Finally
                MyDeleteFile(textFile)
            End Try
        End Function

        ''' <summary>
        ''' Moves the mail into folder; nothing happens when no folder is given.
        ''' </summary>
        Public Sub MoveTheEmail(ByVal msg As Outlook.MailItem, ByVal folder As Outlook.Folder)
            If folder Is Nothing Then Exit Sub
            WriteToLog("MoveTheEmail", "Moving '" & msg.Subject & "' to " & folder.FolderPath)
            msg.Move(folder)
        End Sub

        ''' <summary>
        ''' True when at least one filter is on and the text of each filter that is on is found in
        ''' its field, ignoring case.
        ''' </summary>
        Public Function FilterCheck(ByVal item As Outlook.MailItem) As Boolean
            Dim anyFilter As Boolean = False
            Return FilterMatches(m_prefSubjectLineEnabled, m_prefSubjectLine, anyFilter, item.Subject) _
                AndAlso FilterMatches(m_prefBodyEnabled, m_prefBody, anyFilter, item.Body) _
                AndAlso FilterMatches(m_prefEmailFromEnabled, m_prefEmailFrom, anyFilter, item.SenderEmailAddress, item.SenderName) _
                AndAlso anyFilter
        End Function

        Private Function FilterMatches(ByVal enabledSetting As String, ByVal textSetting As String, ByRef anyFilter As Boolean, ByVal ParamArray fields As String()) As Boolean
            Dim enabled As Integer = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, enabledSetting, "0")
            If enabled = 0 Then Return True
            anyFilter = True
            Dim text As String = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, textSetting, "")
            Return fields.Any(Function(field) field IsNot Nothing AndAlso field.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0)
        End Function

        ''' <summary>
        ''' Finds the folder by its saved full path ("\\Mailbox - Name\Inbox\Sub"); where its ids differ
        ''' from the saved ones, puts the new ids into folder and sets changed.
        ''' </summary>
        Public Sub CheckAndFixFolder(ByVal folder As CFolder, ByRef changed As Boolean, ByVal fullPath As String, ByVal olApp As Outlook.Application)
            Dim found As Outlook.MAPIFolder = Nothing
            Dim folders As Outlook.Folders = olApp.GetNamespace("MAPI").Folders
            For Each folderName In fullPath.TrimStart("\"c).Split("\"c)
                found = Nothing
                For Each candidate As Outlook.MAPIFolder In folders
                    If candidate.Name = folderName Then found = candidate
                Next
                If found Is Nothing Then Exit Sub
                folders = found.Folders
            Next
            If found.EntryID <> folder.EntryId Or found.StoreID <> folder.StoreId Then
                folder.EntryId = found.EntryID
                folder.StoreId = found.StoreID
                changed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_wordApp IsNot Nothing Then
                m_wordApp.Quit(False)
                CYSUtil.YSUtil_DestroyComObject(m_wordApp)
                m_wordApp = Nothing
            End If
            OutlookApplication = Nothing
        End Sub
    End Class
End Namespace
