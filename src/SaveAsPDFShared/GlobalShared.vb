' Shared module for the SaveAsPDF add-in. It holds the setting names kept under the "SaveAsPDF"
' section, a shared Word options record, and helpers for cleaning paths, post-save actions,
' deleting files, logging and checking file locks. The main path is ExecuteProgram. It reads the
' user's choices with GetSetting. It then either copies or moves the saved file into a destination
' folder (deleting any file already there through MyDeleteFile), or it launches a configured
' program with the file as a quoted argument through ProcessStart and PathParsing. All logging
' goes through WriteToLog under the same section name.
Imports System.IO
Imports ElnetoShared
Imports ElnetoShared.CLog
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports HookLibrary

Namespace SaveAsPDFShared
Module GlobalShared

    ''' <summary>
    ''' Used both as the GetSetting section under the application title and as the section for log
    ''' messages, so settings and log entries are grouped together.
    ''' </summary>
    Public Const m_section As String = "SaveAsPDF"
    Public Const m_friendlyName As String = "Save As PDF"
    Public Const m_licensePDFOne As String = "YOUR-PDFONE-LICENSE-KEY"
    Public Const m_licenseDocumentStudio As String = "YOUR-DOCUMENTSTUDIO-LICENSE-KEY"
    ''' <summary>
    ''' Value names read and written under m_section; ExecuteProgram reads the ExecuteCommandLine
    ''' and the three DOS names further down.
    ''' </summary>
    Public Const m_prefFolderCount As String = "FolderCount"
    Public Const m_prefFolderName As String = "FolderName"
    Public Const m_prefFolderEntryId As String = "FolderEntryId"
    Public Const m_prefFolderStoreId As String = "FolderStoreId"
    Public Const m_prefFolderFullPath As String = "FolderFullPath"
    Public Const m_prefSaveAll As String = "SaveAll"
    Public Const m_prefHotkeyKeystroke As String = "HotkeyKeystroke"
    Public Const m_prefHotkeyEnabled As String = "HotkeyEnabled"
    Public Const m_prefSubjectLine As String = "FilterSubjectLine"
    Public Const m_prefSubjectLineEnabled As String = "FilterSubjectLineEnabled"
    Public Const m_prefBody As String = "FilterBody"
    Public Const m_prefBodyEnabled As String = "FilterBodyEnabled"
    Public Const m_prefEmailFrom As String = "FilterEmailFrom"
    Public Const m_prefEmailFromEnabled As String = "FilterEmailFromEnabled"
    Public Const m_prefAutomaticMode As String = "AutomaticMode"
    Public Const m_prefSavePath As String = "SavePath"
    Public Const m_prefAttachmentsSavePath As String = "AttachmentsSavePath"
    Public Const m_prefImitateOutlookFolders As String = "ImitateOutlookFolders"
    Public Const m_prefIncludeMailboxName As String = "IncludeMailboxName"
    Public Const m_prefPromptToSave As String = "PromptToSave"
    Public Const m_prefPromptToSaveAttachments As String = "PromptToSaveAttachments"
    Public Const m_prefPostProcess As String = "PostProcess"
    Public Const m_prefExecuteWanted As String = "ExecuteWanted"
    Public Const m_prefExecuteCommandLine As String = "ExecuteCommandLine"
    Public Const m_prefPrintWanted As String = "PrintWanted"
    Public Const m_prefAutomaticRename As String = "AutomaticRename"
    Public Const m_prefAutomaticRenameKeywords As String = "AutomaticRenameKeywords"
    Public Const m_prefSaveAllAsOneWanted As String = "SaveAllAsOneWanted"
    Public Const m_prefSaveEmailWanted As String = "SaveEmailWanted"
    Public Const m_prefSaveAttachmentsWanted As String = "SaveAttachmentsWanted"
    Public Const m_prefIncludeEmailWithAttachments As String = "IncludeEmailWithAttachments"
    Public Const m_prefIncludeEmailPosition As String = "IncludeEmailPosition"
    Public Const m_prefIncludeFailedAttachments As String = "IncludeFailedAttachments"
    Public Const m_prefAutomaticRenameDateTimeFormat As String = "AutomaticRenameDateTimeFormat"
    Public Const m_prefOverwriteWanted As String = "OverwriteWanted"
    Public Const m_prefOptionalRenameWanted As String = "OptionalRenameWanted"
    Public Const m_prefExceptionMoveWanted As String = "ExceptionMoveWanted"
    Public Const m_prefExceptionFolderName As String = "ExceptionFolderName"
    Public Const m_prefExceptionFolderEntryId As String = "ExceptionFolderEntryId"
    Public Const m_prefExceptionFolderStoreId As String = "ExceptionFolderStoreId"
    Public Const m_prefExceptionCategoryWanted As String = "ExceptionCategoryWanted"
    Public Const m_prefExceptionCategory As String = "ExceptionCategory"
    Public Const m_prefExceptionSuppressWarningsWanted As String = "ExceptionSuppressWarningsWanted"
    Public Const m_prefExceptionSuppressSuccessWanted As String = "ExceptionSuppressSuccessWanted"
    Public Const m_prefCompressionLevel As String = "CompressionLevel"
    Public Const m_prefPDFVersion As String = "PDFVersion"
    Public Const m_prefRawAttachmentsAlwaysWanted As String = "RawAttachmentsAlwaysWanted"
    Public Const m_prefExceptForFileTypes As String = "ExceptForFileTypes"
    Public Const m_prefRemoveEmailHeaderWanted As String = "RemoveEmailHeaderWanted"
    Public Const m_prefAccountNameWanted As String = "AccountNameWanted"
    Public Const m_prefPageNumbersWanted As String = "PageNumbersWanted"
    Public Const m_prefPaperSize As String = "PaperSize"
    Public Const m_prefDOSCommand As String = "DOSCommand"
    Public Const m_prefDOSDestinationPath As String = "DOSDestinationPath"
    Public Const m_prefDOSManualOption As String = "DOSManualOption"
    Public Const m_prefDOSSelectedOption As String = "DOSSelectedOption"

    Public Const m_prefOldHotkeyKeystroke As String = "OldHotkeyKeystroke"

    Public Const m_msgRefreshButton As String = "RefreshButton"
    Public Const m_msgRefreshHotkey As String = "RefreshHotkey"

    ''' <summary>
    ''' Numeric codes for the post-processing choices, kept as plain integers.
    ''' </summary>
    Public Const m_optPostProcessing_read = 0
    Public Const m_optPostProcessing_unread = 1
    Public Const m_optPostProcessing_delete = 2

    Public m_promptToSave, m_promptToSaveAttachments As Integer

    ''' <summary>
    ''' One module-wide WordStartup instance shared by every caller of the module; until something
    ''' assigns it, its fields are zero and False.
    ''' </summary>
    Public m_WordSetting As WordStartup = New WordStartup()

    Structure WordStartup
        Public wordAppAutomationSecurity As Integer
        Public wordAppDisplayAlerts As Integer
        Public wordAppOptionsCreateBackup As Boolean
        Public wordAppOptionsSaveInterval As Integer
        Public wordAppOptionsCheckSpellingAsYouType As Boolean
        Public wordAppOptionsCheckGrammarAsYouType As Boolean
        Public wordAppOptionsCheckGrammarWithSpelling As Boolean
    End Structure

    ''' <summary>
    ''' Returns a copy of newDir with forbidden characters replaced, and leaves newDir unchanged.
    ''' Errors are skipped silently because of On Error Resume Next. Example: "C:\a:b\\c?" keeps its
    ''' drive colon, and ':' and '?' become '-', giving "C-\a-b\\c-"; collapsing backslashes gives
    ''' "C-\a-b\c-"; restoring the colon gives "C:\a-b\c-".
    ''' </summary>
    Function MakeValidPath(ByRef newDir As String, Optional ByRef replacementChar As String = "-") As String
        On Error Resume Next
        Dim result As String
        result = newDir
        Dim invalidChars As String
        Dim position As Integer
        Dim restoreColon As Boolean

        position = 1
        restoreColon = False
        ' A drive letter's colon would be replaced by the loop below along with every other colon,
        ' so its presence is noted here and put back at the end.
        If (Mid(result, 2, 1) = ":") Then
            restoreColon = True
        End If

        ' '#', '/', ':', '*', '?', '<', '>', '|' and the double quote are each replaced everywhere
        ' in the string, one character per pass.
        invalidChars = "#/:*?<>|" & Chr(34)
        While position <= Len(invalidChars)
            result = Replace(result, Mid(invalidChars, position, 1), replacementChar, 1, -1, CompareMethod.Binary)
            position = position + 1
        End While

        ' This also replaces any other characters the framework reports as invalid in a path, such
        ' as control characters.
        For Each c As Char In System.IO.Path.GetInvalidPathChars()
            result = Replace(result, c, replacementChar, 1, -1, CompareMethod.Binary)
        Next

        'now remove consecutive backslashes, but past the first character, so that a network
        'share's leading \\ stays

        result = Left(result, 1) & Mid(result, 2).Replace("\\", "\")

        ' This writes ':' back into position 2 in place, undoing the replacement made above for a
        ' drive path.
        If restoreColon Then
            Mid(result, 2, 1) = ":"
        End If

        MakeValidPath = result
    End Function

    ''' <summary>
    ''' Tick counts are 100-nanosecond units, so names differ between calls unless two calls land in
    ''' the same tick; the result looks like "PrinterRequest_&lt;ticks&gt;.xml".
    ''' </summary>
    Public Function GetUniqueXMLFileName() As String
        Dim dateVal As Long
        dateVal = Date.Now.Ticks
        GetUniqueXMLFileName = "PrinterRequest_" + Convert.ToString(dateVal) + ".xml"
    End Function

    ''' <summary>
    ''' Runs the configured post-save action on pathName. It returns True as soon as the file
    ''' exists, whether or not the action then succeeds. It returns False only when the file is
    ''' missing. lastLineNumber records how far the method got, and the error handler reports it in
    ''' the message box.
    ''' </summary>
    Function ExecuteProgram(ByRef pathName As String) As Boolean
        On Error GoTo errorHandler
        Dim errorMessage As String
        Dim lastLineNumber As Integer
        Dim commandLine As String
        Dim parameterSubstitutionSpot = "%1"
        Dim expandedCommandLine As String = String.Empty

        lastLineNumber = 2

        If My.Computer.FileSystem.FileExists(pathName) Then

            lastLineNumber = 4

            ExecuteProgram = True

            Dim dosCommand As String
            ' A stored value of "1" selects copy or move into a folder; any other number selects
            ' the manual command line. A value that is not numeric makes CInt fail, which jumps to
            ' the error handler.
            dosCommand = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefDOSSelectedOption, "0")

            If CInt(dosCommand) = 1 Then
                WriteToLog("ExecuteProgram", "DOS Command Selected")

                Dim dosCommandName As String
                Dim destFolderPath As String
                Dim fileToMove As String = Path.GetFileName(pathName)

                lastLineNumber = 6

                destFolderPath = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefDOSDestinationPath, "")
                dosCommandName = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefDOSCommand, "")

                ' Both the command name and the destination folder must be set, and the folder
                ' must exist; otherwise the method only writes a log entry.
                If dosCommandName <> String.Empty AndAlso destFolderPath <> String.Empty Then
                    If Directory.Exists(destFolderPath) Then
                        lastLineNumber = 12
                        ' The check is case-sensitive: a command name containing "Copy" copies the
                        ' file, and any other name moves it. Either way the file keeps its name
                        ' inside destFolderPath.
                        If dosCommandName.Contains("Copy") Then
                            CopyFileWithLogging(pathName, destFolderPath + "\" + fileToMove, lastLineNumber)
                        Else
                            MoveFileWithLogging(pathName, destFolderPath + "\" + fileToMove, lastLineNumber)
                        End If
                    Else
                        WriteToLog("ExecuteProgram", "Directory " + destFolderPath + " does not exists")
                    End If
                Else
                    WriteToLog("ExecuteProgram", "dosCommandName: " + dosCommandName + " destFolderPath: " + destFolderPath)
                End If
            Else
                WriteToLog("ExecuteProgram", "Manual Command Selected")
                lastLineNumber = 8

                commandLine = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, m_prefExecuteCommandLine, "")

                If commandLine <> "" Then

                    lastLineNumber = 10

                    ' The "%1" placeholder is removed, not filled in; the file path goes
                    ' separately to ProcessStart, which passes it as the quoted argument.
                    expandedCommandLine = commandLine.Replace(parameterSubstitutionSpot, "")

                    If expandedCommandLine <> String.Empty Then

                        WriteToLog("ExecuteProgram", "Executing " + expandedCommandLine)
                        lastLineNumber = 12

                        ' The returned success flag is not checked, so a failed launch still
                        ' leaves ExecuteProgram returning True.
                        ProcessStart(expandedCommandLine, pathName, True)
                    End If
                End If
            End If
        Else
            WriteToLog("Execute", "File not found: " + pathName)
        End If

        Exit Function

errorHandler:
        errorMessage = "Error occurred. lastLineNumber = " & lastLineNumber & " Reason: " & Err.Description
        CYSUtil.YSUtil_MsgBox(errorMessage, MsgBoxStyle.OkOnly, "SaveAsPDF.ExecuteProgram")

    End Function

    ''' <summary>
    ''' Deletes any existing destination first, because CopyFile without the overwrite flag throws
    ''' when the target exists. lastLineNumber is only echoed in the error text. Failures show a
    ''' message box and return False.
    ''' </summary>
    Private Function CopyFileWithLogging(ByVal source As String, ByVal destination As String, ByVal lastLineNumber As Integer) As Boolean
        Dim errorMessage As String

        Try
            WriteToLog("ExecuteProgram", "Executing Copy " + source + " " + destination)
            If File.Exists(destination) Then
                MyDeleteFile(destination)
            End If

            My.Computer.FileSystem.CopyFile(source, destination)

        Catch ex As Exception
            errorMessage = "Error occurred. lastLineNumber = " & lastLineNumber & " Reason: " & Err.Description
            CYSUtil.YSUtil_MsgBox(errorMessage, MsgBoxStyle.OkOnly, "SaveAsPDF.ExecuteProgram")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Works like CopyFileWithLogging but moves the file, so after success the source path no
    ''' longer exists.
    ''' </summary>
    Private Function MoveFileWithLogging(ByVal source As String, ByVal destination As String, ByVal lastLineNumber As Integer) As Boolean
        Dim errorMessage As String

        Try

            WriteToLog("ExecuteProgram", "Executing Copy " + source + " " + destination)
            If File.Exists(destination) Then
                MyDeleteFile(destination)
            End If

            My.Computer.FileSystem.MoveFile(source, destination)
        Catch ex As Exception
            errorMessage = "Error occurred. lastLineNumber = " & lastLineNumber & " Reason: " & Err.Description
            CYSUtil.YSUtil_MsgBox(errorMessage, MsgBoxStyle.OkOnly, "SaveAsPDF.ExecuteProgram")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Starts fn through the shell with commandline as one quoted argument, so a path with spaces
    ''' stays a single argument. The working directory is fn's folder as found by PathParsing; if fn
    ''' has no separator, strPath stays empty. Returns False if Start throws. Disposing the Process
    ''' object afterwards does not end the started program.
    ''' </summary>
    Private Function ProcessStart(ByRef fn As String, ByRef commandline As String, ByRef Hidden As Boolean) As Boolean

        Dim strPath As String = String.Empty
        Dim strName As String = String.Empty
        Dim quotes = Chr(34) ' just an in-line quotes symbol

        Dim p As Process = New Process()

        PathParsing(fn, strPath, strName)

        'parameters need to be surrounded by quotes

        Try
            If Hidden Then

                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

            End If

            p.StartInfo.FileName = fn
            p.StartInfo.UseShellExecute = True
            ' With shell execution on, a failed start also shows the Windows error dialog to the
            ' user, in addition to the False return.
            p.StartInfo.ErrorDialog = True
            p.StartInfo.Arguments = quotes + commandline + quotes
            p.StartInfo.WorkingDirectory = strPath

            p.Start()
        Catch ex As Exception

            p.Dispose()
            Return False
        End Try

        p.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Same launch as ProcessStart, but with no arguments and no working directory.
    ''' </summary>
    Private Function ProcessStartCMD(ByRef fn As String, ByRef Hidden As Boolean) As Boolean

        Dim p As Process = New Process()

        Try
            If Hidden Then

                p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

            End If

            p.StartInfo.FileName = fn
            p.StartInfo.UseShellExecute = True
            p.StartInfo.ErrorDialog = True

            p.Start()
        Catch ex As Exception

            p.Dispose()
            Return False
        End Try

        p.Dispose()
        Return True

    End Function

    ''' <summary>
    ''' Splits Path at its last '/' or '\'. Example: "C:\Tools\app.exe" finds '\' at index 8, giving
    ''' strPath "C:\Tools\" and strName "app.exe". The scan stops before index 0, so a separator
    ''' only in the first character, no separator at all, or an empty string leaves both outputs
    ''' unchanged. Always returns True.
    ''' </summary>
    Function PathParsing(ByRef Path As String, ByRef strPath As String, ByRef strName As String) As Boolean

        Dim strPathLength As Integer = 0

        For strPathLength = Path.Length - 1 To 1 Step -1
            If Path.Substring(strPathLength, 1) = "/" Or Path.Substring(strPathLength, 1) = "\" Then
                Exit For
            End If
        Next strPathLength

        ' When the loop finds no separator, the counter ends at 0 (or -1 for an empty string),
        ' which is how "not found" is detected here.
        If strPathLength > 0 Then

            strPath = Path.Substring(0, strPathLength + 1)

            Try
                ' A trailing separator, as in "C:\Tools\", makes strName empty, since Substring at
                ' the string's length returns "".
                strName = Path.Substring(strPathLength + 1)

            Catch eb As Exception

                strName = ""

            End Try
        End If
        Return True
    End Function


    ''' <summary>
    ''' Returns True only if the file existed and is gone afterwards. A missing file returns False,
    ''' and a failed delete is logged rather than raised.
    ''' </summary>
    Public Function MyDeleteFile(ByVal myFileName As String) As Boolean
        On Error Resume Next
        Dim retval As Boolean

        retval = False

        If My.Computer.FileSystem.FileExists(myFileName) Then
            My.Computer.FileSystem.DeleteFile(myFileName)

            ' This clears any error the delete raised under Resume Next, so the second existence
            ' check alone decides the result.
            Err.Clear()
            If My.Computer.FileSystem.FileExists(myFileName) Then
                WriteToLog("MyDeleteFile", "Failed to remove " + myFileName)
            Else
                retval = True
            End If
        End If
        MyDeleteFile = retval
    End Function

    ''' <summary>
    ''' A new CLog is created for each message, so no logger state carries from one call to the
    ''' next.
    ''' </summary>
    Public Sub WriteToLog(ByRef moduleName As String, ByRef message As String)
        Dim MyLog As New CLog

        MyLog.SaveMessage(m_section, moduleName, message, False)
        MyLog = Nothing
    End Sub
    ''' <summary>
    ''' Checks if the given file is not locked (i.e. not being written to). This check
    ''' is useful to check if the file has been completed written before trying to process
    ''' or copy it.
    ''' </summary>
    ''' <param name="ThePath">The full path of the file which needs to be checked.</param>
    ''' <returns>
    ''' true => The file is free for one to use.
    ''' false => The file is not ready yet.
    ''' </returns>
    Public Function IsDone(ByVal ThePath As String) As Boolean
        Try
            ' FileShare.None fails if any other handle is open, including read-only ones. A
            ' missing file also fails, and every failure returns False.
            Dim TheFile As FileStream = File.Open(ThePath, FileMode.Open, FileAccess.Read, FileShare.None)
            TheFile.Close()
        Catch ex As IOException
            Return False
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Module
End Namespace
