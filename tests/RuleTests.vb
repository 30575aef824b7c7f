Imports SaveAsPDF.SaveAsPDFShared
Imports Outlook = Microsoft.Office.Interop.Outlook

' The rules that the jobs rest on, each through the module as the engine drives it.
Public Class RuleTests

    <Fact>
    Public Sub DefaultsAreWrittenOnlyForANewVersion()
        Using h As New Harness
            ' The second open at the same version leaves the PostProcess value 2 set after the
            ' first open in place.
            h.OpenExplorer("PostProcess", "2")
            h.OpenExplorer()
            Assert.Equal("2", h.Setting("PostProcess"))

            ' Lowering the stored version makes the next open write the defaults again:
            ' PostProcess goes back to 1, and the version becomes the module's own.
            h.SetSettings("SAPDFVersion", "0.0.0.1")
            h.OpenExplorer()
            Assert.Equal("1", h.Setting("PostProcess"))
            Assert.Equal(h.AddIn.Version, h.Setting("SAPDFVersion"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckFoldersFindsAMovedFolderByItsPathAndLeavesAnUnknownOneAlone()
        Using h As New Harness
            ' Folder 0 keeps the Inbox path written by the first open but has stale ids. Folder 1
            ' names a path that does not exist.
            h.OpenExplorer("FolderCount", "2", "FolderEntryId0", "OLD", "FolderStoreId0", "OLDSTORE",
                           "FolderName1", "Gone", "FolderEntryId1", "X1", "FolderStoreId1", "S1", "FolderFullPath1", "\\Mailbox - Test\Gone")
            h.OpenExplorer()
            ' Folder 0 is found again by its path and takes the Inbox's current ids. Folder 1 is
            ' not found, and its ids stay "X1" and "S1".
            Assert.Equal({h.Inbox.EntryID, h.Inbox.StoreID, "X1", "S1"}, {h.Setting("FolderEntryId0"), h.Setting("FolderStoreId0"), h.Setting("FolderEntryId1"), h.Setting("FolderStoreId1")})
        End Using
    End Sub

    <Fact>
    Public Sub PdfLandsUnderTheMailboxAndOutlookFoldersOnlyWhenAskedFor()
        Using h As New Harness
            Dim mail As Outlook.MailItem = h.AddMail("report.eml")
            ' With both flags on, the mail moved into Inbox\Projects is saved under
            ' SaveRoot\Mailbox - Test\Inbox\Projects.
            h.OpenExplorer("AutomaticRename", "0", "IncludeMailboxName", "1", "ImitateOutlookFolders", "1")
            mail.Move(h.Inbox.Folders.Add("Projects"))
            h.Engine.ClickExplorerButton()
            Assert.True(File.Exists(Path.Combine(h.SaveRoot, "Mailbox - Test", "Inbox", "Projects", "Weekly report- week 10.pdf")))

            ' With both flags off, the same mail's PDF lands straight in SaveRoot.
            h.SetSettings("IncludeMailboxName", "0", "ImitateOutlookFolders", "0")
            h.Engine.ClickExplorerButton()
            Assert.True(File.Exists(Path.Combine(h.SaveRoot, "Weekly report- week 10.pdf")))
        End Using
    End Sub

    <Fact>
    Public Sub FileNameFillsInTheKeywordsWithTheDateFormatAndReplacesInvalidCharacters()
        Using h As New Harness
            h.AddMail("report.eml")
            ' The keywords add the sender's name, and the date format "yyyyMMdd" replaces the
            ' default. The report was received 2026-03-06 17:30 UTC, which in UTC+1 is 18:30 and
            ' gives "20260306".
            h.OpenExplorer("IncludeMailboxName", "0", "AutomaticRenameKeywords", "<sender name> - <subject> - <received date>", "AutomaticRenameDateTimeFormat", "yyyyMMdd")
            h.Engine.ClickExplorerButton()
            Dim received As String = New Date(2026, 3, 6, 17, 30, 0, DateTimeKind.Utc).ToLocalTime().ToString("yyyyMMdd")
            ' The ":" in "Weekly report: week 10" becomes "-". With the mailbox name off, the one
            ' PDF sits straight in SaveRoot.
            Assert.Equal("Carol Report - Weekly report- week 10 - " & received & ".pdf", Path.GetFileName(Directory.GetFiles(h.SaveRoot).Single()))
        End Using
    End Sub

    <Fact>
    Public Sub FilterCheckNeedsOneFilterAndEveryEnabledFilterToMatch()
        Using h As New Harness
            ' SaveAll 0 means a new mail is saved only through an enabled filter. PostProcess 0
            ' marks a saved mail read, so UnRead below tells which mails were saved.
            h.OpenExplorerInAutomaticMode("SaveAll", "0", "PostProcess", "0")
            Dim noFilter As Outlook.MailItem = h.AddMail("report.eml")
            ' "carol REPORT" matches the sender "Carol Report", so the sender match ignores case.
            h.SetSettings("FilterEmailFromEnabled", "1", "FilterEmailFrom", "carol REPORT")
            Dim senderMatches As Outlook.MailItem = h.AddMail("report.eml")
            ' A body filter is now enabled beside the sender filter. The report's body has no
            ' "holiday", so this mail fails even though its sender matches.
            h.SetSettings("FilterBodyEnabled", "1", "FilterBody", "holiday")
            Dim bodyFails As Outlook.MailItem = h.AddMail("report.eml")

            ' Only the mail with exactly one matching enabled filter was saved; the mail with no
            ' filter enabled stays unread, like the one that failed a filter.
            Assert.Equal({True, False, True}, {noFilter.UnRead, senderMatches.UnRead, bodyFails.UnRead})
            Assert.Single(Directory.GetFiles(h.SaveRoot, "*.pdf", SearchOption.AllDirectories))
        End Using
    End Sub

    <Fact>
    Public Sub PostProcessingMarksReadKeepsUnreadOrDeletes()
        ' PostProcess "0" marks the mail read, "1" keeps it unread, and "2" deletes it, leaving it
        ' unread but gone from the Inbox.
        For Each postProcess In {"0", "1", "2"}
            Using h As New Harness
                Dim mail As Outlook.MailItem = h.AddMail("report.eml")
                h.OpenExplorer("PostProcess", postProcess, "PrintSuccessCategory", "Saved")
                h.Engine.ClickExplorerButton()
                Assert.Equal(postProcess <> "0", mail.UnRead)
                Assert.Equal(postProcess = "2", mail.Parent Is Nothing)
                Assert.Equal(postProcess <> "2", h.Inbox.Items.Count = 1)
                ' A deleted mail takes no category.
                Assert.Equal(If(postProcess = "2", Nothing, "Saved"), mail.Categories)
                Assert.Empty(h.Dialogs)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub SuccessCategoryIsKeptWhenPresentAndOtherwiseAddedToTheCategories()
        ' For "Paid", already among the invoice's categories "Archive, Paid", the list stays as it
        ' is. For "Saved", it is appended after ", ". The report had no categories and gets the
        ' category alone.
        For Each category In {"Paid", "Saved"}
            Using h As New Harness
                Dim invoice As Outlook.MailItem = h.AddMail("invoice.eml")
                Dim report As Outlook.MailItem = h.AddMail("report.eml")
                h.OpenExplorer("PrintSuccessCategory", category)
                h.Engine.ClickExplorerButton()
                Assert.Equal(If(category = "Paid", "Archive, Paid", "Archive, Paid, " & category), invoice.Categories)
                Assert.Equal(category, report.Categories)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub FailedSaveGetsTheFailureCategoryAndMovesToTheExceptionFolder()
        Using h As New Harness
            ' A plain file where SavePath expects a folder makes the save fail.
            Dim notAFolder As String = Path.Combine(h.SaveRoot, "file")
            File.WriteAllText(notAFolder, "")
            h.OpenExplorerInAutomaticMode("SavePath", notAFolder, "PrintFailureCategory", "Failed", "ExceptionMoveWanted", "1",
                                          "ExceptionFolderEntryId", h.Exceptions.EntryID, "ExceptionFolderStoreId", h.Exceptions.StoreID)
            Dim mail As Outlook.MailItem = h.AddMail("report.eml")

            ' The failed mail is moved to the exception folder given by its EntryID and StoreID,
            ' and it takes the failure category.
            Assert.Same(h.Exceptions, mail.Parent)
            Assert.Equal("Failed", mail.Categories)
            ' The default PostProcess 1 keeps a mail unread in any case.
            Assert.True(mail.UnRead)
            Assert.Empty(h.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ExecuteProgramCopiesOrMovesThePdfAndReportsAMissingFile()
        ' With ExecuteWanted and DOSSelectedOption 1, the DOS command runs on the saved PDF: Copy
        ' leaves the PDF in SaveRoot, and Move removes it.
        For Each dosCommand In {"Copy", "Move"}
            Using h As New Harness
                Dim destination As String = Path.Combine(h.SaveRoot, "out")
                Directory.CreateDirectory(destination)
                h.AddMail("report.eml")
                h.OpenExplorer("AutomaticRename", "0", "IncludeMailboxName", "0", "ExecuteWanted", "1", "DOSSelectedOption", "1", "DOSCommand", dosCommand, "DOSDestinationPath", destination)
                h.Engine.ClickExplorerButton()
                Assert.True(File.Exists(Path.Combine(destination, "Weekly report- week 10.pdf")))
                Assert.Equal(dosCommand = "Copy", File.Exists(Path.Combine(h.SaveRoot, "Weekly report- week 10.pdf")))
                ' A missing file gives False, and no box comes up for it.
                Assert.False(GlobalShared.ExecuteProgram(Path.Combine(h.SaveRoot, "missing.pdf")))
                Assert.Empty(h.Dialogs)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub CancelledSavePromptEndsTheRunWithNoBoxAndLeavesTheRestUntouched()
        Using h As New Harness
            h.AddMail("invoice.eml")
            Dim report As Outlook.MailItem = h.AddMail("report.eml")
            ' PromptToSave shows a save dialog for each mail. The first answer saves as chosen.pdf
            ' and the second, Nothing, cancels; the first prompt is for the report, as its text
            ' shows.
            h.OpenExplorer("PromptToSave", "1", "AutomaticRename", "0")
            Dim chosen As String = Path.Combine(h.SaveRoot, "chosen.pdf")
            h.SaveAnswers.Enqueue(chosen)
            h.SaveAnswers.Enqueue(Nothing)
            Dim before As Integer = If(File.Exists(Harness.LogFile), File.ReadAllLines(Harness.LogFile).Length, 0)

            ' A cancelled prompt makes the click return 0. The PDF already saved stays, and no
            ' other PDF is written.
            Assert.Equal(0, h.Engine.ClickExplorerButton())

            Assert.Equal({chosen}, Directory.GetFiles(h.SaveRoot, "*.pdf", SearchOption.AllDirectories))
            Assert.Contains("Subject: Weekly report: week 10", Harness.PdfText(chosen))
            ' The cancel is only logged: no ButtonAction box appears, the queue ends with Ready,
            ' and the progress form is closed too.
            Assert.Contains(File.ReadAllLines(Harness.LogFile).Skip(before), Function(l) l.EndsWith("ButtonAction: User selected to cancel the PDF while choosing folder where to save"))
            Assert.DoesNotContain(h.Dialogs, Function(d) d.StartsWith("SaveAsPDF.ButtonAction"))
            Assert.Equal("SaveAsPDF; Status:Ready", h.QueueLines().Last())
            Assert.Empty(Application.OpenForms)
        End Using
    End Sub

    <Fact>
    Public Sub MailArrivingAfterAPromptedSaveIsSavedUnderSavePath()
        Using h As New Harness
            h.AddMail("invoice.eml")
            ' Automatic mode with prompting on. The one save answer is used by the button run for
            ' the invoice.
            h.OpenExplorerInAutomaticMode("PromptToSave", "1", "AutomaticRename", "0", "IncludeMailboxName", "0")
            Dim chosen As String = Path.Combine(h.SaveRoot, "chosen", "invoice copy.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(chosen))
            h.SaveAnswers.Enqueue(chosen)
            Assert.Equal(1, h.Engine.ClickExplorerButton())
            Dim promptedPdf As Byte() = File.ReadAllBytes(chosen)

            ' The report arrives with no save answer queued.
            h.AddMail("report.eml")

            ' The PDF at the chosen path is left byte for byte the same. The new mail is saved
            ' under SavePath, named from its subject, not in the chosen folder.
            Assert.Equal(promptedPdf, File.ReadAllBytes(chosen))
            Assert.Contains("Subject: Weekly report: week 10", Harness.PdfText(Path.Combine(h.SaveRoot, "Weekly report- week 10.pdf")))
        End Using
    End Sub

    <Fact>
    Public Sub AttachmentsGoToTheirFolderOrElseBesideThePdf()
        Using h As New Harness
            Dim attachments As String = Path.Combine(h.SaveRoot, "attachments")
            h.AddMail("invoice.eml")
            ' Attachments go straight to AttachmentsSavePath with no prompt. The invoice carries
            ' invoice-42.txt.
            h.OpenExplorer("IncludeMailboxName", "0", "SaveAttachmentsWanted", "1", "PromptToSaveAttachments", "0", "AttachmentsSavePath", attachments)
            h.Engine.ClickExplorerButton()
            Assert.Equal("Invoice 42: 120 EUR" & vbLf, File.ReadAllText(Path.Combine(attachments, "invoice-42.txt")))

            ' With no attachment folder, the attachment is written beside the PDF, which here is
            ' SaveRoot because the mailbox name is off.
            h.SetSettings("AttachmentsSavePath", "")
            h.Engine.ClickExplorerButton()
            Assert.True(File.Exists(Path.Combine(h.SaveRoot, "invoice-42.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub NewItemOfAnotherTypeIsReportedAsNotSupported()
        Using h As New Harness
            h.OpenExplorerInAutomaticMode()
            Dim meeting As Outlook.MailItem = h.AddMail("Other/meeting.eml")

            ' Unlike the mail id, this id is built without the received time.
            Dim docId As String = ElnetoShared.CYSUtil.YSUtil_GetMD5FromStringConvertToGUID("SaveAsPDF" & h.Inbox.EntryID & meeting.Subject & meeting.EntryID).ToString()
            ' A meeting gets Processing, then Error with its type name, then Ready: no Busy or
            ' Done line, and no PDF.
            Assert.Equal({"SaveAsPDF; Status:Processing; " & docId, "SaveAsPDF; Status:Error; " & docId & "; Not Support type: MeetingItem", "SaveAsPDF; Status:Ready"}, h.QueueLines())
            Assert.Empty(Directory.GetFiles(h.SaveRoot, "*.pdf", SearchOption.AllDirectories))
        End Using
    End Sub

End Class
