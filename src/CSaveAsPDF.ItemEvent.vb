' Handles engine callbacks for this module and acts only when a new item arrives. It reports
' Processing and Busy to the engine queue. If automatic mode and the filters allow, it saves the
' mail as a PDF through a CSaveManager, then prints, runs a program, applies read, unread or
' delete post-processing and tags a category, all according to stored settings. A failed save tags
' a failure category and moves the mail to a configured exception folder, and new-item handling
' always ends with a Done or Error message followed by Ready. It also shows a progress form for
' the save manager, offers a Save As dialog for PDF paths, and starts a temporary Word instance to
' read the user's Word options.
Option Explicit On

Imports System.Runtime.InteropServices
Imports SaveAsPDF.SaveAsPDFShared.GlobalShared
Imports SaveAsPDF.SaveAsPDFShared
Imports ElnetoInterfaceEngine
Imports ElnetoInterfaceEngine.EventSelectors
Imports System.IO
Imports HookLibrary
Imports ElnetoShared
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class CSaveAsPDF
    Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' Has no body, so it returns 0 and no menu command is handled by this module.
    ''' </summary>
    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction
    End Function

    ''' <summary>
    ''' Has no body, so it returns 0 and no hotkey is handled by this module.
    ''' </summary>
    Private Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction
    End Function

    ''' <summary>
    ''' Only evNewItemArrived is acted on; any other selector falls through and returns 0 without
    ''' queue messages. workingOnLine records the last step reached so the error box in the handler
    ''' can name it; for example, 16 means Delete was in progress.
    ''' </summary>
    Private Function YSItemEvent(ByRef EventSelector As ElnetoInterfaceEngine.EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer Implements IModuleAPI.YSItemEvent
        Dim automaticMode As Integer, saveAll As Integer, runThis As Boolean
        Dim mailitem As Outlook.MailItem, pdffilename As String, saveM As CSaveManager, movetofolder As Outlook.Folder, optieprint As Integer
        Dim optieexecute As Integer, optiepostproc As Integer
        Dim workingOnLine As Integer = 0
        Dim itemType As String
        Dim wasUnread As Boolean
        On Error GoTo EH
        itemType = OutlookTypeName(item)
        Dim YSDocId As System.Guid
        If EventSelector = EventSelectorType.evNewItemArrived Then
            If (itemType = "MailItem") Then
                workingOnLine = 1
                ' The document id is derived from the section, folder entry id, subject, received
                ' time and entry id. The same id is repeated in the Processing, Done and Error
                ' messages so they can be paired in the queue.
                YSDocId = YSUtil_GetMD5FromStringConvertToGUID(m_section + folderEntryId + item.subject + item.ReceivedTime().ToString() + item.EntryId)
                m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Processing; " & YSDocId.ToString())
                m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Busy")
            Else
                workingOnLine = 2
                ' A non-mail item gets an id without ReceivedTime and is reported as Processing,
                ' then Error, then Ready. The function exits before any save manager is created.
                YSDocId = YSUtil_GetMD5FromStringConvertToGUID(m_section + folderEntryId + item.subject + item.EntryId)
                WriteToLog("YSItemEvent", "Not Support type: " & itemType)
                m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Processing; " & YSDocId.ToString())
                m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Error; " & YSDocId.ToString() & "; Not Support type: " & itemType)
                m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
                Exit Function
            End If

            ' A save manager is created even when automatic mode is off; in that case it is
            ' disposed at the check further down without having saved anything.
            saveM = New CSaveManager()
            saveM.OutlookApplication = m_engine.olApp

            ' GetSetting returns text that is converted to Integer here, so "0" means off and any
            ' other number means on; non-numeric text raises and lands in the handler.
            automaticMode = GetSetting(YSUtil_GetAppTitle, m_section, "AutomaticMode", "0")
            If automaticMode Then
                workingOnLine = 4
                ' With SaveAll on, every mail is processed; otherwise FilterCheck decides, and a
                ' mail that fails it is only logged.
                saveAll = GetSetting(YSUtil_GetAppTitle, m_section, "SaveAll", "0")
                If saveAll Then
                    runThis = True
                Else
                    runThis = saveM.FilterCheck(item)
                End If
                If runThis Then
                    workingOnLine = 6
                    ' The item is a MailItem at this point, because every other type exited above.
                    mailitem = item

                    ' The read state is captured before saving so the unread post-processing
                    ' option can restore it afterwards.
                    wasUnread = mailitem.UnRead

                    ' An empty file name from SaveEmailAsPDF is treated as a failed save.
                    pdffilename = saveM.SaveEmailAsPDF(mailitem)
                    If pdffilename = "" Then
                        workingOnLine = 8
                        ' An empty value or "(none)" disables failure tagging; any other value is
                        ' added to the mail at most once.
                        Dim failurePrintCategory = GetSetting(YSUtil_GetAppTitle, m_section, "PrintFailureCategory", "(none)")

                        WriteToLog("YSItemEvent", "MarkEmailCategoryValue: " & failurePrintCategory)
                        If failurePrintCategory <> "" Then
                            If failurePrintCategory <> "(none)" Then
                                If mailitem.Categories <> "" Then
                                    ' Categories is a comma-separated string, so it is split and
                                    ' trimmed before an exact match. For example, "Red, Failed"
                                    ' with the setting "Failed" is left alone, while "Red" becomes
                                    ' "Red, Failed", and Save runs only when the string changed.
                                    If mailitem.Categories.Split(","c).Select(Function(c) c.Trim()).Contains(failurePrintCategory) Then
                                        WriteToLog("YSItemEvent", "Category found : " & failurePrintCategory)
                                    Else
                                        ' Added to the categories already on the mail.
                                        mailitem.Categories = mailitem.Categories & ", " & failurePrintCategory
                                        mailitem.Save()
                                    End If
                                Else
                                    mailitem.Categories = failurePrintCategory
                                    mailitem.Save()
                                End If
                            End If
                        End If

                        ' GetExceptionFolder yields Nothing unless moving is enabled and a folder
                        ' entry id is stored; that result is passed to MoveTheEmail unchanged.
                        movetofolder = GetExceptionFolder()
                        saveM.MoveTheEmail(mailitem, movetofolder)
                    Else
                        workingOnLine = 10

                        WriteToLog("YSItemEvent", "Successfully saved (automatic) incoming email: " & mailitem.Subject)

                        'Printing
                        optieprint = GetSetting(YSUtil_GetAppTitle, m_section, "PrintWanted", "0")
                        ' A nonzero PrintWanted sends the PDF path to the AutoPrint module as a
                        ' "Print:" message.
                        If optieprint <> 0 Then
                            WriteToLog("YSItemEvent", "Printing: " & pdffilename)
                            m_engine.YSSendMessageToModule("AutoPrint", "Print:" & pdffilename)
                        End If

                        workingOnLine = 12
                        'Execute
                        optieexecute = GetSetting(YSUtil_GetAppTitle, m_section, "ExecuteWanted", "0")
                        If optieexecute <> 0 Then
                            ExecuteProgram(pdffilename)
                        End If

                        If pdffilename <> "" Then
                            workingOnLine = 14
                            'Postprocess
                            optiepostproc = GetSetting(YSUtil_GetAppTitle, m_section, "PostProcess", m_optPostProcessing_unread)
                            If optiepostproc = m_optPostProcessing_read Then
                                'Unread
                                If mailitem.UnRead Then
                                    mailitem.UnRead = False
                                    mailitem.Save()
                                End If
                            ElseIf optiepostproc = m_optPostProcessing_unread Then
                                ' Only mails that were unread before the save are set back to
                                ' unread, and Save is called only when the flag actually changes.
                                If wasUnread Then
                                    If mailitem.UnRead = False Then
                                        mailitem.UnRead = True
                                        mailitem.Save()
                                    End If
                                End If
                            ElseIf optiepostproc = m_optPostProcessing_delete Then
                                'Delete 
                                workingOnLine = 16

                                ' YPTemporarilyDisabled is stored under the app title section. It
                                ' stays True while Delete runs and DoEvents processes pending
                                ' messages, and is then set back to False.
                                SaveSetting(YSUtil_GetAppTitle, YSUtil_GetAppTitle, "YPTemporarilyDisabled", True)
                                mailitem.Delete()
                                Application.DoEvents()
                                SaveSetting(YSUtil_GetAppTitle, YSUtil_GetAppTitle, "YPTemporarilyDisabled", False)

                                WriteToLog("YSItemEvent", "Deleting email")
                            End If


                            workingOnLine = 18
                            ' Uses the same rules for empty, "(none)" and duplicate values as the
                            ' failure category above.
                            Dim successPrintCategory = GetSetting(YSUtil_GetAppTitle, m_section, "PrintSuccessCategory", "(none)")

                            WriteToLog("YSItemEvent", "MarkEmailCategoryValue: " & successPrintCategory)
                            ' A deleted mail can no longer take a category.
                            If successPrintCategory <> "" AndAlso optiepostproc <> m_optPostProcessing_delete Then
                                If successPrintCategory <> "(none)" Then
                                    If mailitem.Categories <> "" Then
                                        If mailitem.Categories.Split(","c).Select(Function(c) c.Trim()).Contains(successPrintCategory) Then
                                            WriteToLog("YSItemEvent", "Category found : " & successPrintCategory)
                                        Else
                                            mailitem.Categories = mailitem.Categories & ", " & successPrintCategory
                                            mailitem.Save()
                                        End If
                                    Else
                                        mailitem.Categories = successPrintCategory
                                        mailitem.Save()
                                    End If
                                End If
                            End If

                        End If
                    End If

                    workingOnLine = 20
                    ' Setting saveM to Nothing after Dispose keeps the later check from disposing
                    ' it a second time.
                    saveM.Dispose()
                    saveM = Nothing
                    mailitem = Nothing

                Else
                    ' Reached when SaveAll is off and FilterCheck returns False; the mail is left
                    ' untouched but is still reported as Done below.
                    WriteToLog("YSItemEvent", "Failed filter check for email: " & item.Subject)
                End If
            End If
            ' This is true only when automatic mode is off or the filter rejected the mail,
            ' because the processed path has already cleared saveM.
            If (saveM IsNot Nothing) Then
                workingOnLine = 22
                saveM.Dispose()
                saveM = Nothing
            End If
            ' Done is sent whether or not anything was saved; a failed save also ends here after
            ' its exception-folder move.
            m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Done; " & YSDocId.ToString() & "; Complete")
            m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
        End If
        Exit Function
EH:
        ' Any raised error, including a settings conversion or an Outlook call, reports Error with
        ' the id, and Ready follows as it does on the other exit paths.
        m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Error; " & YSDocId.ToString() & "; Error " & Err.Description)
        m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
        ' A failed delete (step 16) clears the flag it set, and the save manager quits its Word.
        If workingOnLine = 16 Then SaveSetting(YSUtil_GetAppTitle, YSUtil_GetAppTitle, "YPTemporarilyDisabled", False)
        If saveM IsNot Nothing Then saveM.Dispose()

        ' The message box names the last step marker reached, not a source line.
        YSUtil_MsgBox("Error occurred at line " & workingOnLine & ".  Reason:" & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.YSItemEvent")
    End Function
    ''' <summary>
    ''' Returns Nothing unless ExceptionMoveWanted is nonzero and an exception folder entry id is
    ''' stored; the store id may be empty and is passed to YSGetFolder as is.
    ''' </summary>
    Private Function GetExceptionFolder() As Outlook.Folder
        Dim movetoexceptionfolder As Integer
        Dim exceptionStoreId As String, exceptionEntryId As String
        GetExceptionFolder = Nothing
        movetoexceptionfolder = GetSetting(YSUtil_GetAppTitle, m_section, "ExceptionMoveWanted", "0")

        If movetoexceptionfolder Then
            exceptionEntryId = GetSetting(YSUtil_GetAppTitle, m_section, "ExceptionFolderEntryId", "")
            exceptionStoreId = GetSetting(YSUtil_GetAppTitle, m_section, "ExceptionFolderStoreId", "")
            If (exceptionEntryId <> "") Then
                Return m_engine.YSGetFolder(exceptionEntryId, exceptionStoreId)
            End If
        End If
    End Function
    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        ' Forwards to the engine log, with this module instance as the source.
        m_engine.WriteToLog(Me, functionName, msg)
    End Sub
    ''' <summary>
    ''' Raised by m_saveManager with the name being worked on. The form is created on first use and
    ''' recreated once disposed, for example after the user closes it. Its label is then updated,
    ''' and the form is refreshed if visible or shown otherwise.
    ''' </summary>
    Private Sub m_saveManager_Progress(ByVal workingOnFilename As String) Handles m_saveManager.Progress
        On Error GoTo EH
        If m_frmProgress Is Nothing Then
            m_frmProgress = New frmProgress
        End If
        If m_frmProgress.IsDisposed Then
            m_frmProgress = Nothing
            m_frmProgress = New frmProgress
        End If
        m_frmProgress.lblEmailAddress.Text = workingOnFilename
        If m_frmProgress.Visible Then
            m_frmProgress.Refresh()
        Else
            m_frmProgress.Show()
        End If

        Exit Sub
EH:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,
                       MsgBoxStyle.OkOnly, "SaveAsPDF.saveManager.Progress")
    End Sub

#Region "SaveAs Prompt"
    ''' <summary>
    ''' Returns the path the user chose, or an empty string on cancel or error, and stores the
    ''' chosen folder as UserSelectedSaveFolder.
    ''' </summary>
    Public Function SaveAsPrompt(ByVal savePath As String) As String
        Dim theFolder As String = String.Empty
        Dim theFilename As String = String.Empty

        On Error GoTo EH

        SaveAsPrompt = ""
        WriteToLog("SaveAsPrompt", "Entering SaveAsPrompt with: " & savePath)
        ' PathParsing fills theFolder and theFilename from savePath.
        GlobalShared.PathParsing(savePath, theFolder, theFilename)

        'Make sure that we don't violate any path length limitations.
        'Due to the limitations of the SaveAs Dialog what is visible here might not be the final filename if the filename is more than 256 characters long.
        If (theFolder.Length + theFilename.Length) > 256 Then
            Dim modifiedFilename As String
            Dim filenameLength As Integer
            modifiedFilename = Path.GetFileNameWithoutExtension(theFilename)
            ' The name loses its extension and is cut by the excess over 256. For example, a
            ' 200-character folder and an 80-character "name.pdf" total 280, an excess of 24, so
            ' the 76-character base name is cut to 52. If the excess exceeds the base name's
            ' length, Substring raises and the handler returns an empty string.
            filenameLength = modifiedFilename.Length - ((theFolder.Length + theFilename.Length) - 256)
            modifiedFilename = modifiedFilename.Substring(0, filenameLength).Trim()
            theFilename = modifiedFilename
        End If

        ' The filter and title come from the language string table. With AddExtension and
        ' DefaultExt set, .pdf is appended when the chosen name has no extension.
        Dim theDialog As SaveFileDialog = New SaveFileDialog()
        theDialog.AddExtension = True
        theDialog.CheckPathExists = True
        theDialog.DefaultExt = "pdf"
        theDialog.FileName = theFilename
        theDialog.Filter = YSUtil_GetHelpForControl(m_langStrings, 238)
        theDialog.Title = YSUtil_GetHelpForControl(m_langStrings, 239)
        theDialog.InitialDirectory = theFolder

        Dim theResult As DialogResult = theDialog.ShowDialog()

        If (theResult = DialogResult.OK) Then
            SaveAsPrompt = theDialog.FileName
            SaveSetting(YSUtil_GetAppTitle, m_section, "UserSelectedSaveFolder", YSUtil_FixPath(Path.GetDirectoryName(theDialog.FileName)))
        End If

        Exit Function
EH:
        SaveAsPrompt = ""
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description,
               MsgBoxStyle.OkOnly, "SaveAsPDF.SaveAsPrompt")
    End Function
#End Region

    ''' <summary>
    ''' Reads the user's Word options through WordSettting and copies five of them into
    ''' m_WordSetting; CreateBackup and SaveInterval are never read, so they are not copied. The
    ''' Boolean result is ignored, so after a failed read the copied fields hold the structure's
    ''' default values.
    ''' </summary>
    Private Sub DoWordStartUp()
        Dim wordSettings As WordSettting
        wordSettings = New WordSettting
        Try
            wordSettings.GetUserWordSettings()
            m_WordSetting.wordAppAutomationSecurity = wordSettings.WordOptions.wordAppAutomationSecurity
            m_WordSetting.wordAppDisplayAlerts = wordSettings.WordOptions.wordAppDisplayAlerts
            m_WordSetting.wordAppOptionsCheckSpellingAsYouType = wordSettings.WordOptions.wordAppOptionsCheckSpellingAsYouType
            m_WordSetting.wordAppOptionsCheckGrammarAsYouType = wordSettings.WordOptions.wordAppOptionsCheckGrammarAsYouType
            m_WordSetting.wordAppOptionsCheckGrammarWithSpelling = wordSettings.WordOptions.wordAppOptionsCheckGrammarWithSpelling
        Catch ex As Exception
            YSUtil_MsgBox("Error occurred.  Reason: " & ex.Message, MsgBoxStyle.OkOnly, "SaveAsPDF.DoPDFWork_1")
        End Try
    End Sub

End Class
''' <summary>
''' Holds Word option values read from a temporary Word instance.
''' </summary>
Public Class WordSettting
    ' Word Default
    Public WordOptions As WordStartup = New WordStartup()
    Public Structure WordStartup
        Public wordAppAutomationSecurity As Integer
        Public wordAppDisplayAlerts As Integer
        Public wordAppOptionsCreateBackup As Boolean
        Public wordAppOptionsSaveInterval As Integer
        Public wordAppOptionsCheckSpellingAsYouType As Boolean
        Public wordAppOptionsCheckGrammarAsYouType As Boolean
        Public wordAppOptionsCheckGrammarWithSpelling As Boolean
    End Structure
    'Get Definne postprocess options
    Public Function GetUserWordSettings() As Boolean
        ' Makes up to ten attempts to start Word and read its options. A read failure inside a
        ' started instance is shown but still ends the loop as a success, while a failure to start
        ' Word uses up an attempt.
        Dim apTmp As Microsoft.Office.Interop.Word.Application = Nothing
        GetUserWordSettings = False
        Dim workingOnLine As Integer = 10
        Dim MyCount As Integer = 0
        While GetUserWordSettings = False And MyCount < 10
            Try
                apTmp = New Microsoft.Office.Interop.Word.Application()
                workingOnLine = 20
                Try
                    WordOptions.wordAppAutomationSecurity = apTmp.AutomationSecurity
                    WordOptions.wordAppDisplayAlerts = apTmp.DisplayAlerts
                    WordOptions.wordAppOptionsCheckSpellingAsYouType = apTmp.Options.CheckSpellingAsYouType
                    WordOptions.wordAppOptionsCheckGrammarAsYouType = apTmp.Options.CheckGrammarAsYouType
                    WordOptions.wordAppOptionsCheckGrammarWithSpelling = apTmp.Options.CheckGrammarWithSpelling
                Catch ex As Exception
                    YSUtil_MsgBox("Error occurred at " & workingOnLine & ".  Reason: " & ex.Message,
                           MsgBoxStyle.OkOnly, "SaveAsPDF.GetUserWordSettings")
                End Try
                GetUserWordSettings = True
            Catch ex As Exception
                ' For an RPC server unavailable error, it pumps messages, waits one second and
                ' runs a full collection so released COM wrappers can be finalized before the next
                ' attempt. Every start failure is also shown in a message box.
                If ex.Message.Contains("The RPC server is unavailable") Then
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(1000)
                    System.GC.Collect(System.GC.MaxGeneration)
                End If
                YSUtil_MsgBox("Error occurred at " & workingOnLine & ".  Reason: " & ex.Message,
                       MsgBoxStyle.OkOnly, "SaveAsPDF.GetUserWordSettings")
                MyCount += 1
            End Try
        End While
        workingOnLine = 30
        System.Windows.Forms.Application.DoEvents()
        Try

            If apTmp IsNot Nothing Then
                ' Quit(False) closes Word without saving documents; it is skipped only when no
                ' instance was ever created.
                apTmp.Quit(False)
            End If
        Catch ex As Exception
            YSUtil_MsgBox("Error occurred at line " & workingOnLine & ".  Reason: " & ex.Message, MsgBoxStyle.OkOnly, "SaveAsPDF.CloseWord")
        End Try
        workingOnLine = 40
        Try
            ' The COM reference is released explicitly and a collection is forced, so this wrapper
            ' does not hold the Word instance open.
            YSUtil_DestroyComObject(apTmp)
            apTmp = Nothing
            workingOnLine = 50
            System.GC.Collect()
            ' True only when one of the attempts above read the settings.
            GetUserWordSettings = MyCount < 10
        Catch ex As Exception
            YSUtil_MsgBox("Error occurred at line " & workingOnLine & ".  Reason: " & ex.Message, MsgBoxStyle.OkOnly, "SaveAsPDF.CloseWord")
            GetUserWordSettings = False
        End Try
    End Function
End Class
