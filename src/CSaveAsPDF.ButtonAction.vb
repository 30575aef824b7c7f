' Handles a toolbar button press by saving Outlook mail to PDF: the current item of the active
' inspector when buttonId is m_inspectorButton, otherwise every item in the active explorer's
' selection. A fresh CSaveManager does the saving and builds the file name, while settings read
' with GetSetting under the app title and m_section decide the prompts, the message boxes,
' printing through the AutoPrint module, running the saved file, read/unread/delete
' post-processing and category tagging. A failed save gets the failure category and is moved to
' the exception folder. The engine queue is told Busy first and Ready on each exit, and the save
' manager is disposed before every return. The result is 1 after a normal run and 0 after a cancel
' or an error raised before the end.
Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports SaveAsPDF.SaveAsPDFShared

Partial Public Class CSaveAsPDF
    Implements ElnetoInterfaceEngine.IModuleAPI

    ''' <summary>
    ''' buttonId alone picks the branch: m_inspectorButton handles one open item, and any other
    ''' value handles the explorer selection. The result is 0 until the normal end sets it to 1.
    ''' </summary>
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction
' Any runtime error jumps to errHandler, which shows the last value of workingOnLine, so each step
' updates it before it runs.
On Error GoTo errHandler

        ' Set to Indeterminate before each InformationBox and read back afterwards; Checked means
        ' the user ticked the box's check box, and that choice is stored so the box is not shown
        ' again.
        Dim chkState As CheckState
        Dim functionReturnValue As Integer

        Dim saveResult As String
        Dim msg As Outlook.MailItem
        Dim olApp As Outlook.Application
        Dim olWin As Outlook.Inspector
        Dim olExp As Outlook.Explorer
        Dim olSel As Outlook.Selection

        Dim olItem As Object
        Dim i As Integer
        Dim exceptionFolder As Outlook.Folder
        Dim postProcessResult As Integer
        Dim printWanted As Integer
        Dim executeResult As Integer
        Dim suppressErrorResult As Integer
        Dim suppressSaveSuccessResult As Integer
        Dim attachmentsResult As Integer
        Dim prevSelectedSaveFolder As String
        ' The mail's UnRead value captured before saving, so the unread post-processing option can
        ' restore it afterwards.
        Dim ReadState As Boolean
        Dim choosefolderresult As String

        ' Step marker shown by the error handler; the inspector branch uses even values from 4 to
        ' 22, the explorer branch even values from 200 to 222.
        Dim workingOnLine As Integer

        Dim targetString As String
        Dim printCategory As String
        Dim itemType As String

        ' Marks the module busy in the engine queue. The normal end, the cancel returns and the
        ' error handler post Ready again.
        Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Busy")
        workingOnLine = 2
        functionReturnValue = 0

        ' A new save manager is built for every button press and needs OutlookApplication set
        ' before any call; each exit path disposes it.
        m_saveManager = New SaveAsPDFShared.CSaveManager
        m_saveManager.OutlookApplication = Me.m_engine.olApp

        If buttonId = m_inspectorButton Then
            'ButtonAction is being called from the inspector instance
            workingOnLine = 4
            ' Fetched up front, but used only when a save fails and the mail is moved.
            exceptionFolder = GetExceptionFolder()
            olApp = Me.m_engine.olApp
            olWin = olApp.ActiveInspector
            ' Only "MailItem" is processed; any other type is logged and skipped.
            itemType = ElnetoShared.CYSUtil.OutlookTypeName(olWin.CurrentItem)
            Select Case itemType
                Case "MailItem"
                    msg = olWin.CurrentItem
                    targetString = ""
                    ReadState = msg.UnRead
                    ' The stored string, default "1", is used as a flag, so the Save As prompt is
                    ' shown unless the setting is "0".
                    GlobalShared.m_promptToSave = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PromptToSave", "1")
                    If GlobalShared.m_promptToSave Then
                        ' The folder chosen in the last prompt is offered first, with SavePath as
                        ' the fallback when none was remembered.
                        prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolder", "")
                        If prevSelectedSaveFolder = "" Then
                            prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "SavePath", "")
                        End If
                        ' The folder and file name are joined by plain concatenation, so the
                        ' folder has to end with a separator; for example "C:\PDF\" and "Invoice"
                        ' give "C:\PDF\Invoice.pdf".
                        targetString = m_saveManager.PreparePDFFileName(msg) & ".pdf"
                        targetString = prevSelectedSaveFolder & targetString

                        ' An empty string from the prompt means the user cancelled.
                        targetString = SaveAsPrompt(targetString)
                        ' A cancel ends the whole action: Ready is posted, the save manager
                        ' disposed and 0 returned, with nothing saved.
                        If targetString = "" Then
                            WriteToLog("Inspector ButtonAction", "User selected to cancel the PDF while choosing folder where to save")
                            msg = Nothing
                            olItem = Nothing
                            olSel = Nothing
                            olExp = Nothing
                            olApp = Nothing
                            Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
                            m_saveManager.Dispose()
                            Return functionReturnValue
                        End If
                        ' The chosen path is not passed to SaveEmailAsPDF; it is kept only in
                        ' these two settings, the folder normalised by YSUtil_FixPath.
                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolder", CYSUtil.YSUtil_FixPath(Path.GetDirectoryName(targetString)))
                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFilename", Path.GetFileName(targetString))
                    Else
                        ' Without a prompt the remembered folder is cleared and targetString stays
                        ' empty, which sends the success handling below into its second branch.
                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolder", "")
                    End If
                    ' Both settings are combined with And, so the attachment folder prompt appears
                    ' only when both are set; with "1" and "1" the test is 1 And 1 = 1, and with
                    ' "SaveAttachmentsWanted" at "0" it is 0.
                    attachmentsResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "SaveAttachmentsWanted", "0")
                    GlobalShared.m_promptToSaveAttachments = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PromptToSaveAttachments", "1")
                    If (GlobalShared.m_promptToSaveAttachments And attachmentsResult) Then
                        prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "AttachmentsSavePath", "")
                        ' The configured attachment folder is created if missing so the chooser
                        ' can start in it.
                        If Not Directory.Exists(prevSelectedSaveFolder) Then
                            My.Computer.FileSystem.CreateDirectory(prevSelectedSaveFolder)
                        End If
                        ' Shows the folder chooser starting at prevSelectedSaveFolder; an empty
                        ' result is treated as a cancel.
                        choosefolderresult = ElnetoShared.CYSUtil.YSUtil_ChooseFolder_Display(0, ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 193), True, prevSelectedSaveFolder)
                        ' Stored before the cancel test, so a cancel leaves this setting empty;
                        ' unlike the explorer branch, the result is stored without YSUtil_FixPath.
                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolderAttachements", choosefolderresult)
                        If choosefolderresult = "" Then
                            WriteToLog("Inspector ButtonAction", "User selected to cancel the PDF while choosing where to save")
                            msg = Nothing
                            olItem = Nothing
                            olSel = Nothing
                            olExp = Nothing
                            olApp = Nothing
                            Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
                            m_saveManager.Dispose()
                            Return functionReturnValue
                        End If
                    Else
                        ' Cleared so a folder chosen during an earlier run is not reused.
                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolderAttachements", "")
                    End If
                    workingOnLine = 6
                    ' Created for the duration of the save and closed after the Select Case.
                    m_frmProgress = New frmProgress
                    ' Returns the saved file's path, or an empty string when the save failed.
                    saveResult = m_saveManager.SaveEmailAsPDF(msg)
                    If saveResult = "" Then 'save failed
                        workingOnLine = 8
                        WriteToLog("Inspector ButtonAction", "Failed to save email from explorer selection: " & msg.Subject)
                        ' In this branch a failure box is shown unless
                        ' ExceptionSuppressWarningsWanted is "1"; ticking the box's check box sets
                        ' that setting, so later failures are only logged.
                        suppressErrorResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressWarningsWanted", "0")
                        If suppressErrorResult = 0 Then
                            chkState = CheckState.Indeterminate
                            InfoBox.InformationBox.Show("Failed to save email ", chkState, m_friendlyName, New Icon(My.Application.Info.DirectoryPath & "\Images\ElnetoSoftware.ico"), InfoBox.InformationBoxCheckBox.Show, InfoBox.InformationBoxOrder.TopMost)
                            If chkState = CheckState.Checked Then
                                SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressWarningsWanted", "1")
                            End If
                        End If
                        workingOnLine = 10
                        ' "(none)", which is also the default, and an empty value both mean no
                        ' failure category is applied.
                        printCategory = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PrintFailureCategory", "(none)")
                        WriteToLog("YSItemEvent", "MarkEmailCategoryValue: " & printCategory)
                        If printCategory <> "" Then
                            If printCategory <> "(none)" Then
                                'Already has a category, need to check if it already has the correct category
                                If msg.Categories <> "" Then
                                    ' Categories is one comma-delimited string, so it is split
                                    ' and each name compared whole: "Printed" is not "Print".
                                    If msg.Categories.Split(","c).Select(Function(c) c.Trim()).Contains(printCategory) Then
                                        WriteToLog("YSItemEvent", "Category found : " & printCategory)
                                    Else
                                        ' Added to the list, so the categories the message already
                                        ' had are kept.
                                        msg.Categories = msg.Categories & ", " & printCategory
                                        msg.Save()
                                    End If
                                Else
                                    msg.Categories = printCategory
                                    msg.Save()
                                End If
                            End If
                        End If
                        workingOnLine = 12
                        ' The failed mail is moved to the exception folder only after its category
                        ' has been saved.
                        m_saveManager.MoveTheEmail(msg, exceptionFolder)
                    Else
                        workingOnLine = 14
                        ' Follow-up actions run only when the returned path exists on disk; a
                        ' non-empty result without a file gets no message, print, run or
                        ' post-processing.
                        If My.Computer.FileSystem.FileExists(saveResult) Then
                            ' Both branches show the same success box, gated by
                            ' ExceptionSuppressSuccessWanted, and differ only in what they log.
                            If targetString <> "" Then
                                'If we are in the prompt to save mode, no need to show a confirmation of the success of the save, they already know
                                workingOnLine = 16
                                suppressSaveSuccessResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "0")
                                If suppressSaveSuccessResult = 0 Then
                                    chkState = CheckState.Indeterminate
                                    InfoBox.InformationBox.Show("Successfully saved email to '" & saveResult & "'", chkState, m_friendlyName, New Icon(My.Application.Info.DirectoryPath & "\Images\ElnetoSoftware.ico"), InfoBox.InformationBoxCheckBox.Show, InfoBox.InformationBoxOrder.TopMost)
                                    If chkState = CheckState.Checked Then
                                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "1")
                                    End If
                                End If
                                WriteToLog("Inspector ButtonAction", "Successfully saved from explorer selection: " & saveResult)
                            Else
                                suppressSaveSuccessResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "0")
                                If suppressSaveSuccessResult = 0 Then
                                    chkState = CheckState.Indeterminate
                                    InfoBox.InformationBox.Show("Successfully saved email to '" & saveResult & "'", chkState, m_friendlyName, New Icon(My.Application.Info.DirectoryPath & "\Images\ElnetoSoftware.ico"), InfoBox.InformationBoxCheckBox.Show, InfoBox.InformationBoxOrder.TopMost)
                                    If chkState = CheckState.Checked Then
                                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "1")
                                    End If
                                End If
                                WriteToLog("Inspector ButtonAction", "Successfully saved incoming email: " & msg.Subject)
                                WriteToLog("Inspector ButtonAction", "PDF saved to " & saveResult)
                            End If
                            workingOnLine = 18
                            ' Printing is handed to the AutoPrint module as a "Print:" message
                            ' carrying the PDF path.
                            printWanted = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PrintWanted", "0")
                            If printWanted Then
                                WriteToLog("Inspector ButtonAction", "Printing: " & saveResult)
                                Me.m_engine.YSSendMessageToModule("AutoPrint", "Print:" & saveResult)
                            End If
                            workingOnLine = 20
                            executeResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExecuteWanted", "0")
                            If executeResult Then
                                ' The saved PDF path is handed to ExecuteProgram when
                                ' ExecuteWanted is set.
                                GlobalShared.ExecuteProgram(saveResult)
                            End If
                            workingOnLine = 22
                            If saveResult <> "" Then
                                'Perform Post Processing actions
                                postProcessResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PostProcess", GlobalShared.m_optPostProcessing_unread)
                                If postProcessResult = GlobalShared.m_optPostProcessing_read Then
                                    ' Saved only when the flag actually changes, which avoids a
                                    ' needless write.
                                    If msg.UnRead Then
                                        msg.UnRead = False
                                        msg.Save()
                                    End If
                                ElseIf postProcessResult = GlobalShared.m_optPostProcessing_unread Then
                                    ' If the mail was unread when the button was pressed and is
                                    ' now read, it is made unread again; a mail that was already
                                    ' read is left alone.
                                    If ReadState Then
                                        If Not msg.UnRead Then
                                            msg.UnRead = True
                                            msg.Save()
                                        End If
                                    End If
                                ElseIf postProcessResult = GlobalShared.m_optPostProcessing_delete Then
                                    ' YPTemporarilyDisabled is stored under the app title as both
                                    ' application and section, not under m_section; it is True
                                    ' only around the delete and the DoEvents call, which lets
                                    ' pending window messages run while the flag is set.
                                    SaveSetting(CYSUtil.YSUtil_GetAppTitle(), CYSUtil.YSUtil_GetAppTitle(), "YPTemporarilyDisabled", True)
                                    msg.Delete()
                                    System.Windows.Forms.Application.DoEvents()
                                    SaveSetting(CYSUtil.YSUtil_GetAppTitle(), CYSUtil.YSUtil_GetAppTitle(), "YPTemporarilyDisabled", False)
                                    WriteToLog("SaveAttachment", "Deleting email")
                                End If
                                ' The success category follows the same rules as the failure
                                ' category: "(none)" or empty means none, a category already in
                                ' the list is not added twice, and others are appended.
                                printCategory = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PrintSuccessCategory", "(none)")
                                WriteToLog("YSItemEvent", "MarkEmailCategoryValue: " & printCategory)
                                ' A deleted message can no longer take a category.
                                If printCategory <> "" AndAlso postProcessResult <> GlobalShared.m_optPostProcessing_delete Then
                                    If printCategory <> "(none)" Then
                                        'Already has a category, need to check if it already has the correct category
                                        If msg.Categories <> "" Then
                                            If msg.Categories.Split(","c).Select(Function(c) c.Trim()).Contains(printCategory) Then
                                                WriteToLog("YSItemEvent", "Category found : " & printCategory)
                                            Else
                                                msg.Categories = msg.Categories & ", " & printCategory
                                                msg.Save()
                                            End If
                                        Else
                                            msg.Categories = printCategory
                                            msg.Save()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Releases the mail reference before the shared cleanup below.
                    msg = Nothing

                Case Else
                    WriteToLog("Inspector ButtonAction", "Item type " & itemType & " not supported ")

            End Select

            ' The form exists only if a MailItem was handled, hence the Nothing check.
            If m_frmProgress IsNot Nothing Then m_frmProgress.Close()
            m_frmProgress = Nothing

            olWin = Nothing
            olApp = Nothing
        Else
            'ButtonAction is being called from the explorer instance
            workingOnLine = 200
            ' The exception folder and the selection are read once, before the loop.
            exceptionFolder = GetExceptionFolder()
            olApp = Me.m_engine.olApp
            olExp = olApp.ActiveExplorer
            olSel = olExp.Selection

            m_frmProgress = New frmProgress
            m_frmProgress.ProgressBar1.Minimum = 0
            ' The bar runs from 0 to the number of selected items, one step per item.
            m_frmProgress.ProgressBar1.Maximum = olSel.Count
            m_frmProgress.ProgressBar1.Value = 0
            m_frmProgress.ProgressBar1.Visible = True

            ' Items are taken from the last to the first; the bar still counts upwards, so with 3
            ' selected items i = 3, 2, 1 gives values 1, 2, 3.
            For i = olSel.Count To 1 Step -1
                workingOnLine = 202
                m_frmProgress.ProgressBar1.Value = olSel.Count - i + 1
                olItem = olSel.Item(i)
                itemType = ElnetoShared.CYSUtil.OutlookTypeName(olItem)

                Select Case itemType

                    Case "MailItem"
                        msg = olItem
                        ' Captured per mail, so each mail's own unread state is restored under the
                        ' unread option.
                        ReadState = msg.UnRead

                        WriteToLog("ButtonAction", "Saving email from explorer: " & msg.Subject)

                        targetString = ""

                        ' SavePath is read first as the folder used when no prompt is shown.
                        prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "SavePath", "")
                        targetString = m_saveManager.PreparePDFFileName(msg) & ".pdf"
                        GlobalShared.m_promptToSave = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PromptToSave", "1")
                        ' The Save As prompt appears once for each selected mail, not once for the
                        ' whole selection.
                        If GlobalShared.m_promptToSave Then

                            prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolder", "")
                            If prevSelectedSaveFolder = "" Then
                                prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "SavePath", "")
                            End If

                            targetString = prevSelectedSaveFolder & targetString
                            targetString = SaveAsPrompt(targetString)
                            ' Cancelling one mail's prompt abandons the rest of the selection;
                            ' mails handled earlier in the loop keep their PDFs and
                            ' post-processing.
                            If targetString = "" Then
                                WriteToLog("ButtonAction", "User selected to cancel the PDF while choosing folder where to save")
                                msg = Nothing
                                olItem = Nothing
                                olSel = Nothing
                                olExp = Nothing
                                olApp = Nothing
                                Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
                                ' The progress form is closed here because the normal close after
                                ' the loop is skipped by the early return.
                                m_frmProgress.Close()
                                m_frmProgress = Nothing
                                m_saveManager.Dispose()
                                Return functionReturnValue
                            End If
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolder", CYSUtil.YSUtil_FixPath(Path.GetDirectoryName(targetString)))
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFilename", Path.GetFileName(targetString))

                        Else
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolder", "")
                            ' Unlike the inspector branch, the non-prompting path also builds a
                            ' full target path, so targetString is non-empty for every mail here.
                            targetString = prevSelectedSaveFolder & targetString
                        End If

                        attachmentsResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "SaveAttachmentsWanted", "0")
                        GlobalShared.m_promptToSaveAttachments = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PromptToSaveAttachments", "1")
                        ' The same And test as the inspector branch, repeated for each mail, so
                        ' the attachment folder chooser can appear once per mail.
                        If (GlobalShared.m_promptToSaveAttachments And attachmentsResult) Then
                            prevSelectedSaveFolder = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "AttachmentsSavePath", "")
                            If Not Directory.Exists(prevSelectedSaveFolder) Then
                                My.Computer.FileSystem.CreateDirectory(prevSelectedSaveFolder)
                            End If
                            choosefolderresult = ElnetoShared.CYSUtil.YSUtil_ChooseFolder_Display(0, ElnetoShared.CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 193), True, prevSelectedSaveFolder)
                            ' The chosen folder is normalised with YSUtil_FixPath before it is
                            ' stored.
                            choosefolderresult = CYSUtil.YSUtil_FixPath(choosefolderresult)
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolderAttachements", choosefolderresult)
                            ' A cancel in the attachment folder chooser also abandons the
                            ' remaining selected mails.
                            If choosefolderresult = "" Then
                                WriteToLog("ButtonAction", "User selected to cancel the PDF while choosing where to save")
                                msg = Nothing
                                olItem = Nothing
                                olSel = Nothing
                                olExp = Nothing
                                olApp = Nothing
                                Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
                                m_frmProgress.Close()
                                m_frmProgress = Nothing
                                m_saveManager.Dispose()
                                Return functionReturnValue
                            End If
                        Else
                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "UserSelectedSaveFolderAttachements", "")
                        End If
                        workingOnLine = 204
                        saveResult = m_saveManager.SaveEmailAsPDF(msg)
                        ' In this branch a failed save shows no message box; it is logged, tagged
                        ' with the failure category and moved to the exception folder.
                        If saveResult = "" Then 'save failed
                            WriteToLog("Button Action", "Failed to save email from explorer selection: " & msg.Subject)
                            workingOnLine = 206
                            printCategory = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PrintFailureCategory", "(none)")
                            WriteToLog("YSItemEvent", "MarkEmailCategoryValue: " & printCategory)
                            If printCategory <> "" Then
                                If printCategory <> "(none)" Then
                                    'Already has a category, need to check if it already has the correct category
                                    If msg.Categories <> "" Then

                                        If msg.Categories.Split(","c).Select(Function(c) c.Trim()).Contains(printCategory) Then
                                            WriteToLog("YSItemEvent", "Category found : " & printCategory)
                                        Else
                                            msg.Categories = msg.Categories & ", " & printCategory
                                            msg.Save()
                                        End If
                                    Else
                                        msg.Categories = printCategory
                                        msg.Save()
                                    End If
                                End If
                            End If
                            workingOnLine = 210
                            ' The move happens after the category change has been saved.
                            m_saveManager.MoveTheEmail(msg, exceptionFolder)
                        Else
                            workingOnLine = 212
                            ' As in the inspector branch, follow-up actions need the returned file
                            ' to exist on disk.
                            If My.Computer.FileSystem.FileExists(saveResult) Then
                                If targetString <> "" Then
                                    'if prev process was prompt to save, no need to tell them the file was saved
                                    workingOnLine = 214
                                    suppressSaveSuccessResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "0")
                                    If suppressSaveSuccessResult = 0 Then
                                        chkState = CheckState.Indeterminate
                                        InfoBox.InformationBox.Show("Successfully saved email to '" & saveResult & "'", chkState, m_friendlyName, New Icon(My.Application.Info.DirectoryPath & "\Images\ElnetoSoftware.ico"), InfoBox.InformationBoxCheckBox.Show, InfoBox.InformationBoxOrder.TopMost)
                                        If chkState = CheckState.Checked Then
                                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "1")
                                        End If
                                    End If
                                    WriteToLog("ButtonAction", "Successfully saved from explorer selection: " & saveResult)
                                Else
                                    suppressSaveSuccessResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "0")
                                    If suppressSaveSuccessResult = 0 Then
                                        chkState = CheckState.Indeterminate
                                        InfoBox.InformationBox.Show("Successfully saved email to '" & saveResult & "'", chkState, m_friendlyName, New Icon(My.Application.Info.DirectoryPath & "\Images\ElnetoSoftware.ico"), InfoBox.InformationBoxCheckBox.Show, InfoBox.InformationBoxOrder.TopMost)
                                        If chkState = CheckState.Checked Then
                                            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExceptionSuppressSuccessWanted", "1")
                                        End If
                                    End If
                                    WriteToLog("ButtonAction", "Successfully saved incoming email: " & msg.Subject)
                                    WriteToLog("ButtonAction", "PDF saved to " & saveResult)
                                End If
                                workingOnLine = 216
                                ' Each successfully saved mail is sent to AutoPrint on its own.
                                printWanted = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PrintWanted", "0")


                                If printWanted Then
                                    WriteToLog("ButtonAction", "Printing: " & saveResult)
                                    Me.m_engine.YSSendMessageToModule("AutoPrint", "Print:" & saveResult)
                                End If
                                workingOnLine = 218
                                executeResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "ExecuteWanted", "0")
                                If executeResult Then
                                    GlobalShared.ExecuteProgram(saveResult)
                                End If
                                workingOnLine = 220
                                If saveResult <> "" Then
                                    'Perform Post Processing actions
                                    postProcessResult = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PostProcess", GlobalShared.m_optPostProcessing_unread)
                                    If postProcessResult = GlobalShared.m_optPostProcessing_read Then
                                        If msg.UnRead Then
                                            msg.UnRead = False
                                            msg.Save()
                                        End If
                                    ElseIf postProcessResult = GlobalShared.m_optPostProcessing_unread Then
                                        If ReadState Then
                                            If Not msg.UnRead Then
                                                msg.UnRead = True
                                                msg.Save()
                                            End If
                                        End If
                                    ElseIf postProcessResult = GlobalShared.m_optPostProcessing_delete Then
                                        ' The flag is set and cleared around each deleted mail; if
                                        ' Delete throws, the error handler clears it because
                                        ' workingOnLine is 220.
                                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), CYSUtil.YSUtil_GetAppTitle(), "YPTemporarilyDisabled", True)
                                        msg.Delete()
                                        System.Windows.Forms.Application.DoEvents()
                                        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), CYSUtil.YSUtil_GetAppTitle(), "YPTemporarilyDisabled", False)
                                        WriteToLog("SaveAttachment", "Deleting email")
                                    End If
                                    ' No category is added to a deleted mail, for the same reason
                                    ' as in the inspector branch.
                                    printCategory = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "PrintSuccessCategory", "(none)")
                                    WriteToLog("YSItemEvent", "MarkEmailCategoryValue: " & printCategory)
                                    If printCategory <> "" AndAlso postProcessResult <> GlobalShared.m_optPostProcessing_delete Then
                                        If printCategory <> "(none)" Then
                                            'Already has a category, need to check if it already has the correct category
                                            If msg.Categories <> "" Then
                                                If msg.Categories.Split(","c).Select(Function(c) c.Trim()).Contains(printCategory) Then
                                                    WriteToLog("YSItemEvent", "Category found : " & printCategory)
                                                Else
                                                    msg.Categories = msg.Categories & ", " & printCategory
                                                    msg.Save()
                                                End If
                                            Else
                                                msg.Categories = printCategory
                                                msg.Save()
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        workingOnLine = 222
                        ' The mail's COM reference is released at the end of each pass, before the
                        ' next item is fetched.
                        CYSUtil.YSUtil_DestroyComObject(msg)
                        msg = Nothing
                    Case Else
                        WriteToLog("ButtonAction", "Item type " & itemType & " not supported ")
                End Select

                ' Runs for every selected item, including the types that were skipped.
                CYSUtil.YSUtil_DestroyComObject(olItem)
                olItem = Nothing

            Next i
            ' Reached only when every selected item was processed without a cancel.
            m_frmProgress.Close()
            m_frmProgress = Nothing

        End If

        ' On the normal path the manager is also set to Nothing, after it is disposed.
        m_saveManager.Dispose()
        m_saveManager = Nothing

        ' Set just before the final Ready message, so only a run that reaches this point returns
        ' 1.
        functionReturnValue = 1

        'Return functionReturnValue prior to exiting function execution
        Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
        Return functionReturnValue
errHandler:

        'set status to ready here because we had an error
        Me.m_engine.YSSendMessageToModule("EngineQueue", "SaveAsPDF; Status:Ready")
        ' A failed delete clears the flag it set, and the save manager quits its Word.
        If postProcessResult = GlobalShared.m_optPostProcessing_delete AndAlso (workingOnLine = 22 OrElse workingOnLine = 220) Then SaveSetting(CYSUtil.YSUtil_GetAppTitle(), CYSUtil.YSUtil_GetAppTitle(), "YPTemporarilyDisabled", False)
        ' Runs before the message box, so the save manager is released even if the user leaves the
        ' box open.
        If m_saveManager IsNot Nothing Then m_saveManager.Dispose()

        ' The number shown is the workingOnLine step marker, not a source line.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & workingOnLine & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.ButtonAction")

        ' Closed after the error box, whichever branch created it.
        If m_frmProgress IsNot Nothing Then m_frmProgress.Close()
        m_frmProgress = Nothing
        ' Normally 0 here; it is 1 only if the error came from the final Ready message after the
        ' result was set.
        Return functionReturnValue

    End Function

End Class
