Imports ElnetoInterfaceEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

' The settings live in one registry, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Joins the module as the program does: an Outlook stand-in with one mailbox, the engine stand-in
''' that loads the module by its ProgId, and a watcher that answers any modal box. Each harness starts
''' from no SaveAsPDF settings and saves under its own folder.
''' </summary>
Public Class Harness
    Implements IDisposable

    Public Const AppTitle As String = "ElnetoSoftware"
    Public ReadOnly OlApp As New Outlook.Application
    Public ReadOnly Session As Outlook.NameSpace = OlApp.GetNamespace("MAPI")
    Public ReadOnly Inbox, Exceptions As Outlook.Folder
    Public ReadOnly Engine As New CEngine(OlApp)
    Public ReadOnly AddIn As IModuleAPI
    Public ReadOnly SaveRoot As String = Path.Combine(Path.GetTempPath(), "SaveAsPDF.Tests", Guid.NewGuid().ToString("N"))
    ' The title and texts of every modal box and of every form open beside it.
    Public ReadOnly Dialogs As New List(Of String)
    ' The answers to the next save dialogs: the file to save as, or Nothing to cancel. Any other box,
    ' and a save dialog with no answer left, is answered with OK.
    Public ReadOnly SaveAnswers As New Queue(Of String)
    Public Shared ReadOnly LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ElnetoSoftware", "SaveAsPDF.log")
    Private ReadOnly m_watcher As Threading.Timer
    Private ReadOnly m_answered As New HashSet(Of Form)

    Public Sub New()
        If GetAllSettings(AppTitle, "SaveAsPDF") IsNot Nothing Then DeleteSetting(AppTitle, "SaveAsPDF")
        Dim mailbox As Outlook.Folder = Session.Folders.Add("Mailbox - Test")
        Inbox = mailbox.Folders.Add("Inbox")
        Exceptions = mailbox.Folders.Add("Exceptions")
        Directory.CreateDirectory(SaveRoot)
        m_watcher = New Threading.Timer(AddressOf AnswerModalBox, Nothing, 100, 100)
        AddIn = Engine.LoadModule("CSaveAsPDF_NET.CSaveAsPDF")
    End Sub

    Public Function AddMail(ByVal name As String) As Outlook.MailItem
        Return Session.OpenSharedItem(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Mails", name)).Move(Inbox)
    End Function

    ''' <summary>
    ''' Opens an explorer on the Inbox's mails (the first open writes the defaults), then sets the
    ''' settings given as name, value pairs, saving under SaveRoot with no success box.
    ''' </summary>
    Public Sub OpenExplorer(ParamArray settings As String())
        Engine.OpenExplorer(New Outlook.Explorer With {.Selection = New Outlook.Selection(Inbox.Items)})
        SetSettings("SavePath", SaveRoot, "ExceptionSuppressSuccessWanted", "1")
        SetSettings(settings)
    End Sub

    ''' <summary>
    ''' Opens the explorer once more after AutomaticMode is set, so that the engine watches the Inbox.
    ''' </summary>
    Public Sub OpenExplorerInAutomaticMode(ParamArray settings As String())
        OpenExplorer(settings.Concat({"AutomaticMode", "1"}).ToArray())
        Engine.OpenExplorer(OlApp.ActiveExplorer)
    End Sub

    Public Sub SetSettings(ParamArray settings As String())
        For i = 0 To settings.Length - 1 Step 2
            SaveSetting(AppTitle, "SaveAsPDF", settings(i), settings(i + 1))
        Next
    End Sub

    Public Function Setting(ByVal name As String) As String
        Return GetSetting(AppTitle, "SaveAsPDF", name, "")
    End Function

    Public Function QueueLines() As List(Of String)
        Return Engine.Messages.Where(Function(m) m.StartsWith("EngineQueue: ")).Select(Function(m) m.Substring(13)).ToList()
    End Function

    Public Shared Function PdfText(ByVal pdfFile As String) As String
        Using pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & pdfFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text As String = pdftotext.StandardOutput.ReadToEnd()
            pdftotext.WaitForExit()
            Return text
        End Using
    End Function

    ' Runs on a timer thread: a form list that changes meanwhile, or a box whose window is not made yet,
    ' is left for the next tick.
    Private Sub AnswerModalBox(ByVal state As Object)
        Try
            Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
            For Each box In forms.Where(Function(f) f.Modal AndAlso f.IsHandleCreated AndAlso Not m_answered.Contains(f))
                box.BeginInvoke(Sub()
                                    For Each form In forms
                                        Dialogs.Add(form.Text & ": " & String.Join(" | ", form.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                    Next
                                    For Each check In box.Controls.OfType(Of CheckBox)()
                                        check.Checked = True
                                    Next
                                    Dim saveButton As Button = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Save")
                                    If saveButton Is Nothing OrElse SaveAnswers.Count = 0 Then
                                        box.DialogResult = DialogResult.OK
                                    ElseIf SaveAnswers.Peek() Is Nothing Then
                                        SaveAnswers.Dequeue()
                                        box.DialogResult = DialogResult.Cancel
                                    Else
                                        box.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = SaveAnswers.Dequeue()
                                        saveButton.PerformClick()
                                    End If
                                End Sub)
                m_answered.Add(box)
            Next
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_watcher.Dispose()
        Engine.Shutdown()
        Directory.Delete(SaveRoot, True)
    End Sub
End Class
