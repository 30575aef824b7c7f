Imports ElnetoInterfaceEngine
Imports SaveAsPDF.SaveAsPDFShared
Imports Outlook = Microsoft.Office.Interop.Outlook

' One test for each call that the engine makes on the module, through the engine stand-in.
Public Class ModuleApiTests

    <Fact>
    Public Sub EngineCreatesTheModuleByItsProgIdAndReadsItsIdentity()
        Using h As New Harness
            ' The same key comes back as the AddInId setting that startup writes, as the next test
            ' checks.
            Assert.Equal("47", h.AddIn.Key)
            Assert.Equal("SaveAsPDF", h.AddIn.RegistryName)
            Assert.Equal("Save As PDF", h.AddIn.FriendlyName)
            Assert.Equal("", h.AddIn.User)
            ' Four dotted numbers, the form that is stored as SAPDFVersion and compared on each
            ' explorer open.
            Assert.Matches("^\d+\.\d+\.\d+\.\d+$", h.AddIn.Version)
        End Using
    End Sub

    <Fact>
    Public Sub StartupKeepsTheFirstEngineWritesTheAddInIdAndReadsTheWordOptions()
        ' Resets the shared Word settings so that the wait below sees 0 until the module has read
        ' Word's options; a value left by an earlier test would otherwise pass at once.
        GlobalShared.m_WordSetting = New GlobalShared.WordStartup()
        Using h As New Harness
            Assert.Equal("47", h.Setting("AddInId"))
            ' A second engine handed to YSStartup after the harness's own: the click below still
            ' reports its status to the first engine and the second gets no message, so the module
            ' keeps the engine it met first.
            Dim other As Object = New CEngine(h.OlApp)
            h.AddIn.YSStartup(other)
            h.OpenExplorer()
            Assert.Equal(1, h.Engine.ClickExplorerButton())
            Assert.Contains("SaveAsPDF; Status:Ready", h.QueueLines())
            Assert.Empty(DirectCast(other, CEngine).Messages)
            Dim waited As Integer = 0
            ' Word's options are read apart from the click, so this polls up to 100 times at 50
            ' ms, about five seconds; the Word stub's DisplayAlerts starts at -1.
            While GlobalShared.m_WordSetting.wordAppDisplayAlerts = 0 AndAlso waited < 100
                Threading.Thread.Sleep(50)
                waited += 1
            End While
            Assert.Equal(-1, GlobalShared.m_WordSetting.wordAppDisplayAlerts)
            Assert.True(GlobalShared.m_WordSetting.wordAppOptionsCheckSpellingAsYouType)
            Assert.Empty(h.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ExplorerOpenWritesDefaultsAddsTheButtonAndSubscribesInAutomaticMode()
        Using h As New Harness
            ' Opened directly rather than through OpenExplorer, so the defaults that the first
            ' open writes are read before SavePath and the success box are overridden.
            h.Engine.OpenExplorer(New Outlook.Explorer With {.Selection = New Outlook.Selection(h.Inbox.Items)})
            Assert.Equal("1", h.Setting("FolderCount"))
            Assert.Equal(h.Inbox.EntryID, h.Setting("FolderEntryId0"))
            Assert.Equal(h.Inbox.StoreID, h.Setting("FolderStoreId0"))
            Assert.Equal("\\Mailbox - Test\Inbox", h.Setting("FolderFullPath0"))
            Assert.Equal("<subject> - <received date>", h.Setting("AutomaticRenameKeywords"))
            ' 1 is a completed run; the other tests show 0 for a cancelled prompt and -1 where no
            ' button was added.
            Assert.Equal(1, h.Engine.ClickExplorerButton())

            ' The second open, with AutomaticMode set, subscribes to the Inbox, so the mail added
            ' next is saved with no click.
            h.OpenExplorerInAutomaticMode()
            h.AddMail("report.eml")
            Assert.Contains("SaveAsPDF; Status:Ready", h.QueueLines())
            Assert.Single(Directory.GetFiles(h.SaveRoot, "*.pdf", SearchOption.AllDirectories))
        End Using
    End Sub

    <Fact>
    Public Sub InspectorButtonIsAddedForSentMailAndMeetingsOnly()
        ' Each mail gets its own harness: only the draft, which was never sent, gets no button and
        ' gives -1.
        For Each mail In {"Other/draft.eml", "report.eml", "Other/meeting.eml"}
            Using h As New Harness
                h.OpenExplorer()
                h.Engine.OpenInspector(New Outlook.Inspector With {.CurrentItem = h.AddMail(mail)})
                Assert.Equal(If(mail = "Other/draft.eml", -1, 1), h.Engine.ClickInspectorButton())
                Assert.Empty(h.Dialogs)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ExplorerButtonSavesEachSelectedMailWithProgressFormAndSuccessBox()
        Using h As New Harness
            h.AddMail("invoice.eml")
            h.AddMail("report.eml")
            ' Turns the success box back on for this run only.
            h.OpenExplorer("ExceptionSuppressSuccessWanted", "0")

            Assert.Equal(1, h.Engine.ClickExplorerButton())

            Dim folder As String = Path.Combine(h.SaveRoot, "Mailbox - Test")
            ' The name follows the default keywords "<subject> - <received date>": the invoice,
            ' received 2026-03-03 09:15 UTC, is shown in local time as "yyyy-MM-dd HH-mm". It
            ' lands under "Mailbox - Test" because the mailbox name is included by default.
            Dim invoice As String = Harness.PdfText(Path.Combine(folder, "Invoice 42 (March) - " & New Date(2026, 3, 3, 9, 15, 0, DateTimeKind.Utc).ToLocalTime().ToString("yyyy-MM-dd HH-mm") & ".pdf"))
            Assert.Contains("Subject: Invoice 42 (March)", invoice)
            Assert.Contains("The total is 120 EUR.", invoice)
            Assert.Equal(2, Directory.GetFiles(folder, "*.pdf").Length)
            ' A button run reports only Busy, then Ready; unlike automatic mode, it sends no
            ' Processing or Done lines for each mail.
            Assert.Equal({"SaveAsPDF; Status:Busy", "SaveAsPDF; Status:Ready"}, h.QueueLines())
            ' The success box came up with the progress form open beside it, and its ticked check box
            ' turned the box off for the second mail.
            Assert.Contains(h.Dialogs, Function(d) d.StartsWith("Save As PDF: Successfully saved email to '" & folder))
            ' The progress form shows the report's subject "Weekly report: week 10" with the colon
            ' turned into "-".
            Assert.Contains(h.Dialogs, Function(d) d.StartsWith("Save As PDF Status:  | Weekly report- week 10 - ") AndAlso d.EndsWith(" | Processing"))
            ' Two entries, made when the success box came up for the first mail: the box itself
            ' and the progress form beside it. The harness ticks the box's check box, which writes
            ' 1 to the setting and keeps the box away for the second mail.
            Assert.Equal(2, h.Dialogs.Count)
            Assert.Equal("1", h.Setting("ExceptionSuppressSuccessWanted"))
        End Using
    End Sub

    <Fact>
    Public Sub InspectorButtonSavesTheOpenMail()
        Using h As New Harness
            h.AddMail("invoice.eml")
            Dim report As Outlook.MailItem = h.AddMail("report.eml")
            ' With AutomaticRename off, the name is the subject alone, with ":" replaced: "Weekly
            ' report- week 10.pdf".
            h.OpenExplorer("AutomaticRename", "0")
            h.Engine.OpenInspector(New Outlook.Inspector With {.CurrentItem = report})

            Assert.Equal(1, h.Engine.ClickInspectorButton())

            Dim saved As String() = Directory.GetFiles(h.SaveRoot, "*.pdf", SearchOption.AllDirectories)
            ' The invoice is in the Inbox too, yet only the open report is saved.
            Assert.Equal("Weekly report- week 10.pdf", Path.GetFileName(saved.Single()))
            Assert.Contains("All systems ran fine this week.", Harness.PdfText(saved.Single()))

            ' A mail deleted after its save takes no success category, and the run ends well.
            h.SetSettings("PostProcess", "2", "PrintSuccessCategory", "Saved")
            ' PostProcess 2 deletes the mail after its save, so it has no parent folder and no
            ' category, and the run still returns 1.
            Assert.Equal(1, h.Engine.ClickInspectorButton())
            Assert.Null(report.Parent)
            Assert.Null(report.Categories)
            Assert.Empty(h.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub NewMailInAutomaticModeIsSavedAndReportedToTheQueue()
        Using h As New Harness
            ' PostProcess 0 marks a saved mail read, which the UnRead check below depends on.
            h.OpenExplorerInAutomaticMode("PostProcess", "0")
            Dim mail As Outlook.MailItem = h.AddMail("report.eml")

            ' The document id is a GUID made from the MD5 of "SaveAsPDF", the folder's EntryID,
            ' the subject, the received time and the mail's EntryID. The same id ties the
            ' Processing line to its Done line.
            Dim docId As String = ElnetoShared.CYSUtil.YSUtil_GetMD5FromStringConvertToGUID("SaveAsPDF" & h.Inbox.EntryID & mail.Subject & mail.ReceivedTime.ToString() & mail.EntryID).ToString()
            ' For one new mail the order is Processing with its id, Busy, Done with "Complete",
            ' then Ready.
            Assert.Equal({"SaveAsPDF; Status:Processing; " & docId, "SaveAsPDF; Status:Busy", "SaveAsPDF; Status:Done; " & docId & "; Complete", "SaveAsPDF; Status:Ready"}, h.QueueLines())
            Assert.False(mail.UnRead)
            Assert.Contains("Subject: Weekly report: week 10", Harness.PdfText(Directory.GetFiles(h.SaveRoot, "*.pdf", SearchOption.AllDirectories).Single()))

            ' A mail deleted after its save takes no success category and is reported Done.
            h.SetSettings("PostProcess", "2", "PrintSuccessCategory", "Saved")
            Dim invoice As Outlook.MailItem = h.AddMail("invoice.eml")
            Assert.Null(invoice.Parent)
            ' The invoice keeps its own categories "Archive, Paid" and gains no "Saved", because
            ' it was deleted.
            Assert.Equal("Archive, Paid", invoice.Categories)
            ' The last line is Ready, so the Done line is the one before it.
            Assert.EndsWith("; Complete", h.QueueLines()(h.QueueLines().Count - 2))
            Assert.Empty(h.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub SendMessageAnswersNoError()
        Using h As New Harness
            Assert.Equal("noerror", h.Engine.YSSendMessageToModule("SaveAsPDF", "RefreshButton"))
        End Using
    End Sub

    <Fact>
    Public Sub ShutdownLogsTheStopAndReleasesTheEngine()
        Using h As New Harness
            ' Only the lines that shutdown adds are checked, so the existing log length is counted
            ' first; the log may not exist yet.
            Dim before As Integer = If(File.Exists(Harness.LogFile), File.ReadAllLines(Harness.LogFile).Length, 0)

            Assert.Equal(0, h.AddIn.YSShutdown())

            ' Shutdown writes exactly one log line.
            Assert.EndsWith("SaveAsPDF.Shutdown: SaveAsPDF is stopping", File.ReadAllLines(Harness.LogFile).Skip(before).Single())
            ' After shutdown the module has let go of the engine, so a button action fails with a
            ' NullReferenceException rather than running.
            Assert.ThrowsAny(Of NullReferenceException)(Function() h.AddIn.YSButtonAction(1, False))
            Assert.Empty(h.Dialogs)
        End Using
    End Sub

End Class
