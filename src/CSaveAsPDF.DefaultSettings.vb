Imports ElnetoShared.CYSUtil

Partial Public Class CSaveAsPDF
		Implements ElnetoInterfaceEngine.IModuleAPI

#Region "COMMON METHODS"


	''' <summary>
	''' Writes a full or partial set of default settings into the registry section m_section
	''' whenever the stored SAPDFVersion stamp differs from Me.Version. The set is chosen by the
	''' value of User. Before that, for one user value, it checks that the stored SMTP address is
	''' one of two licensed addresses and warns if it is not. Keys that a branch does not write are
	''' left untouched, so a short branch only overrides the keys it names. Errors never reach the
	''' caller: they are shown in a message box tagged with the last progress marker.
	''' </summary>
	Private Sub EnsureDefaultSettings()

		' Every failure in the body jumps to PROC_ERR, whether it comes from the registry or from
		' an Outlook COM call. The handler has no Resume, so the first error ends the method.
		' Settings written before the error stay written, the rest of the branch is skipped, and
		' SAPDFVersion is not updated, so the whole restore runs again on the next call.
		On Error GoTo PROC_ERR

		' The three Outlook objects are used only to find the default Inbox. Each branch that
		' fills them sets all three back to Nothing once the folder keys are saved.
		Dim objOlApp As Microsoft.Office.Interop.Outlook.Application
		Dim objNs As Microsoft.Office.Interop.Outlook.NameSpace
		Dim objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
		' sPath, sEntryId and sStoreId hold the Inbox's display path and its two identifiers
		' between reading them from Outlook and writing them to the numbered folder keys.
		Dim sPath As String
		Dim sEntryId As String
		Dim sStoreId As String
		' Progress marker that PROC_ERR reports as the "line" in its message. It is set to even
		' values from 2 to 16 before risky steps, so the error text tells which stage was reached,
		' not which statement failed.
		Dim dLine As Integer
		Dim sUser As String

		' User is read once into a local so that the licence check and the whole branch chain test
		' the same text. A User of Nothing compares equal to "" under VB string equality, so it
		' takes the empty-user branch.
		sUser = User

		' Marker 2 covers only the licence check, so an error while reading or lowering the stored
		' address reports 2.
		dLine = 2

		' sOldVersion is the stamp written at the end of the last completed restore and
		' sNewVersion is the running version. bRestoreDefaults records whether the two differ.
		Dim sOldVersion As String
		Dim sNewVersion As String
		Dim bRestoreDefaults As Boolean

		' This check runs on every call, not only when defaults are restored, and only for this
		' exact user value. It reads from a fixed section name rather than m_section under the
		' same app title, so it depends on a key written by other code.
		If sUser = "Harbor Lane Legal" Then
			Dim sEmail As String
			sEmail = GetSetting(YSUtil_GetAppTitle, "ElnetoSoftware", "UserSMTPAddress", "")
			' Lower-casing the stored address makes the comparison below ignore case, so an
			' address saved with capitals still matches the lower-case literals. GetSetting
			' returns the "" default when the key is missing, so ToLower is always called on a
			' real string here.
			sEmail = sEmail.ToLower()
			Dim bEmailOK As Boolean = False
			' Only an exact match with one of the two literal addresses sets bEmailOK. Any other
			' text, including "" for a missing key, leaves it False. VB's Or evaluates both
			' comparisons, which has no side effect here.
			If sEmail = "user.one@harborlane.example" Or sEmail = "user.two@harborlane.example" Then
				bEmailOK = True
			End If
			' The warning only informs. After OK is pressed, execution continues into the version
			' check, and defaults are restored exactly as for any other user. When the address key
			' is missing, the message shows empty quotes.
			If Not bEmailOK Then
				MsgBox("Warning: User '" & sEmail & "' is not licensed for this version of Save As PDF", MsgBoxStyle.OkOnly, m_friendlyName)
			End If
		End If


		' From here, marker 4 covers the version read and the choice of branch. Branches that
		' never reach Outlook keep reporting 4, including the early flag writes that some branches
		' make before their Outlook lookup.
		dLine = 4

		' Reset explicitly so that the decision below depends only on the version comparison.
		bRestoreDefaults = False

		' The "" default means the stamp has never been written. That happens on a first run, or
		' after an earlier restore stopped on an error before reaching the final stamp write.
		sOldVersion = GetSetting(YSUtil_GetAppTitle, m_section, _
				"SAPDFVersion", "")
		' Me.Version is compared as plain text, so any difference in spelling counts, including a
		' change to a lower version, not only a higher one.
		sNewVersion = Me.Version

		' Three cases follow from this test. Stamp missing (""): restore. Stamp differing from
		' Me.Version in any character: restore. Stamp equal: the whole block is skipped and every
		' setting the user changed is kept. The first test only adds a case when Me.Version is
		' itself "": an empty stamp then forces a restore on every call.
		If sOldVersion = "" Or _
				sOldVersion <> sNewVersion Then

			' Setting this flag writes nothing by itself. The stamp is updated only after the
			' chosen branch finishes without an error.
			bRestoreDefaults = True

		End If

		' A restore only writes keys and never deletes any. A branch that writes few keys
		' therefore leaves every other key at its previous value, or absent on a first run.
		If bRestoreDefaults Then

			' Branches are tested top to bottom and the first match wins. The empty user value is
			' therefore handled before any named one, and the prefix test further down would also
			' catch any later exact name that starts with the same text. Only the final Else
			' handles an unmatched user value.
			If sUser = "" Then

				' Marker 6 covers getting the Outlook application from the engine and its MAPI
				' namespace. Marker 8 covers the Inbox lookup, and 10, 12 and 14 cover reading the
				' Inbox's path, EntryID and StoreID.
				dLine = 6
				' m_engine.olApp supplies the Outlook Application object. This method neither
				' creates nor quits it, and clearing objOlApp later only drops this local
				' reference.
				objOlApp = m_engine.olApp

				' "MAPI" is the only namespace type Outlook's GetNamespace accepts. It gives
				' access to the profile's stores and their default folders.
				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				' The default Inbox of the profile's default store becomes the single folder in
				' the list written below. Any COM failure here jumps to PROC_ERR with marker 8.
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				' FolderPath is the Inbox's display path, which starts with two backslashes and
				' the store name. It is saved twice below, as FolderName0 and FolderFullPath0.
				sPath = objFolder.FolderPath
				dLine = 12
				' EntryID together with StoreID identifies the folder independently of its display
				' path. Outlook's GetFolderFromID takes exactly this pair, so the folder can still
				' be found after a rename.
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				' Marker 16 stays set through every registry write that follows. Any failure among
				' them reports 16, not the key that failed.
				dLine = 16

				' The folder list is stored as a count plus keys suffixed 0, 1 and so on, and this
				' writes a one-item list. The Integer 1 is stored as the text "1" because
				' SaveSetting stores strings. Keys for index 1 and higher from an earlier list are
				' not deleted; they are only left beyond the new count.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				' Index 0 receives the display path and both identifiers, all read from the same
				' Inbox object above.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				' FolderPath is read again from the COM object instead of reusing sPath. Both
				' reads return the same property, so FolderName0 and FolderFullPath0 hold
				' identical text after a restore.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				' Released in reverse order of acquisition, after the last use of objFolder.
				' Nothing further down in this branch touches Outlook.
				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				' From here the branch writes the full option set. Most on/off options are stored
				' as "0" or "1", while a few keys further down use "True" or "False". Only text is
				' stored, so an edited value must keep the spelling already used for that key.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				' The hotkey is written disabled but with F3 already filled in, so turning it on
				' later changes only the enable flag.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				' Each filter pairs an enable flag with its text. All three pairs start disabled
				' with empty text, and every full branch writes them in the same order.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				' AutomaticMode is off here. Exactly one branch below stores "1" for it.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' The save folder is built by appending the subfolder name and a trailing
				' backslash directly to whatever YSUtil_GetUserDefaultFolder(False) returns. No
				' separator is added in this method.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				' Of the three save modes written here, only SaveAllAsOneWanted is on.
				' SaveEmailWanted and SaveAttachmentsWanted are off.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				' "before" is the only value any branch stores for IncludeEmailPosition.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				' The rename template is stored as literal text with angle-bracket placeholders.
				' It is written together with its date-time format and with AutomaticRename set to
				' "1".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<subject> - <received date>")
				' A .NET custom format: four-digit year, two-digit month and day, then the 24-hour
				' hour and minutes. A time of 14:07 renders its time part as "14:07".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyy-MM-dd HH:mm")
				' ImitateOutlookFolders and PromptToSave are both off here; several branches below
				' turn one or both on.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "0")
				' Every branch that writes the full option set stores "1" for PostProcess.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				' These two keys use "True"/"False" rather than "0"/"1"; the note on value
				' spellings above applies.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				' Every full branch stores the text "Default" for both CompressionLevel and
				' PDFVersion.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")


				' Three branches store "1" for IncludeMailboxName: this one, the branch for the
				' group of five user values, and the branch that turns AutomaticMode on. All other
				' full branches store "0".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				' Execution after saving is off and its command line is empty, so enabling it
				' later also needs a command to be entered.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				' PaperSize is stored as a number in text form. Most branches store "2" and three
				' store "7".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				' The DOS options are written as a set of four: a command, an empty destination,
				' and two selectors stored as "1" and "0". Every full branch writes the same four
				' values.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				' Exception handling starts with moving and category tagging off, an empty folder
				' name and identifiers, and the category "(none)". Only one branch below enables a
				' category.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				' Last key of the full set. Control then leaves the If chain and writes the
				' version stamp.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "NORTHUNION" Then

				' This flag is written before any Outlook call, so it is saved even if the Inbox
				' lookup below fails and the rest of the branch is skipped. No other branch writes
				' PropPageEnabled.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PropPageEnabled", "True")

				' The Inbox lookup and the folder keys repeat the empty-user branch step for step,
				' with the same markers.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' SavePath here is a fixed drive path stored as written, not built from
				' YSUtil_GetUserDefaultFolder.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", "S:\Administration\Docushare\Upload\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				' Renaming is off here, and no rename template or date-time format is written. Any
				' template stored earlier is left as it was.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				' Apart from SavePath and renaming, this branch differs from the empty-user branch
				' by storing "0" for IncludeMailboxName.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Birchwood Property Group" Then
				' This branch neither touches Outlook nor writes any folder keys, so FolderCount
				' and the numbered folder keys keep whatever was stored before, or stay absent on
				' a first run. dLine is still 4, so any registry error in this branch is reported
				' as 4.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' SavePath is the root of a fixed drive letter.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", "Z:\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				' AutomaticRename is off and no template is written, as in the branch above.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "0")
				' Unlike most branches, this one stores "1" for both ImitateOutlookFolders and
				' PromptToSave.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser.StartsWith("Valmont") Then
				' This branch is matched by StartsWith, so every user value that begins with the
				' tested text lands here. Because it sits before the exact-name tests below, a
				' later name with that prefix would never reach its own branch.
				' String.StartsWith(String) compares case-sensitively, using the current culture.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' SavePath is a fixed drive root. This value and IncludeMailboxName "0" below are
				' the only two values that differ from the empty-user branch.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", "U:\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<subject> - <received date>")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyy-MM-dd HH:mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Redfield District" Or _
				sUser = "Orbitec Global" Or _
				sUser = "Plains Mutual Insurers" Or _
				sUser = "Stadtwerk Nord" Or _
				sUser = "Coverline Solutions" Then

				' Any of the five user values tested with Or selects this branch, and VB's Or
				' evaluates all five comparisons. The keys and values written match the empty-user
				' branch one for one, so a change meant for both must be made in both places.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")

				' Same composed default path as in the empty-user branch: the user default folder
				' with the subfolder name appended.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<subject> - <received date>")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyy-MM-dd HH:mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Breeze Services Ltd" Then
				' This branch writes only the one-item Inbox folder list. Every other option keeps
				' its previous value, or stays absent on a first run. The version stamp is still
				' written afterwards, so later starts with the same version do not revisit these
				' keys.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				' Nothing else is written for this user value once the Outlook references are
				' cleared.
				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing
			ElseIf sUser = "Riverbend Prosecutor's Bureau" Then
				' Short branch: besides the folder list, it writes only SavePath,
				' SaveAllAsOneWanted, PromptToSave and ImitateOutlookFolders, and all other keys
				' keep their previous values. The next three branches write exactly the same keys
				' with the same values.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

				' Built from the user default folder, as in the empty-user branch.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				' All four short branches turn prompting on, unlike the empty-user branch, which
				' stores "0".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")

			ElseIf sUser = "Steadfast Risk Co." Then
				' Identical to the branch above in keys and values; only the user value that
				' selects it differs.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")

			ElseIf sUser = "LaborGuard" Then
				' Again the same four-setting short set plus the Inbox folder list.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")

			ElseIf sUser = "QXAPD" Then

				' Last of the four identical short branches; as in the others, options it does not
				' name keep their stored values.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")

			ElseIf sUser = "Youth Care Agency" Then

				' Full option set. It differs from the empty-user branch in SavePath,
				' IncludeEmailWithAttachments "1", PromptToSave "1", RawAttachmentsAlwaysWanted
				' "True", IncludeMailboxName "0" and PaperSize "7".
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' A fixed local path stored as written; nothing in this method checks that it
				' exists.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", "C:\eDISon\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				' Here the email is included with attachments, where the empty-user default is
				' "0".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<subject> - <received date>")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyy-MM-dd HH:mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				' One of three branches that store "True" for RawAttachmentsAlwaysWanted.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				' One of the three branches that store "7" instead of the "2" used elsewhere.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "7")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Timberline Mills" Then

				' AllowOnOff is written before any Outlook call, so it persists even if the Inbox
				' lookup fails. Three branches write this key, always as "True".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AllowOnOff", "True")

				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' SavePath is a network share path rather than a drive letter, stored exactly as
				' written.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", "\\fileserver.example\Documents\Auto_Attach")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				' The placeholder order is reversed compared with the default template, so the
				' received date comes first.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<received date> - <subject>")
				' A hyphen replaces the colon between hour and minute, so 14:07 renders as
				' "14-07".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyy-MM-dd HH-mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Seeblick Advokatur" Then

				' The same early AllowOnOff write as in the branch above, made before Outlook is
				' touched so that it survives a failed lookup.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AllowOnOff", "True")

				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				' A lower-case drive root, stored as given.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", "g:\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				' The template combines the received date, a literal letter, the sender name and
				' the subject. Text outside the angle brackets is stored as typed.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<received date> M <sender name> - <subject>")
				' Two-digit year, month and day separated by dots. The same pattern is written to
				' DateFormat below, and TimeFormat is set empty.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yy.MM.dd")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"DateFormat", _
						"yy.MM.dd")
				' TimeFormat is written as an empty string rather than skipped, so any older value
				' is overwritten.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"TimeFormat", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				' This "True"/"False" key is written only by five branches that also store
				' PromptToSave "1". The empty-user branch leaves it untouched.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSaveOnceWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				' Raw attachments on, as in the branch with the fixed local SavePath.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "7")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Lakeside College - Tech Services" Then

				' The full set with the most changes. The all-as-one mode is off and attachments
				' are saved separately with the email included. ImitateOutlookFolders and both
				' prompt keys are on, and ExceptionSuppressSuccessWanted is "1".
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				' The only branch that stores "0" for SaveAllAsOneWanted and "1" for
				' SaveAttachmentsWanted.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				' Three placeholders, the received date, the sender name and the subject,
				' separated by " - ".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<received date> - <sender name> - <subject>")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyy-MM-dd HH-mm")
				' The date and time formats are also stored separately, with a hyphen in the time,
				' so 14:07 gives "14-07".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"DateFormat", "yyyy-MM-dd")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"TimeFormat", "HH-mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSaveOnceWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				' Success suppression is on here; the empty-user branch stores "0".
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Prairie Ecology Board" Then

				' A full set like the branch above, but it keeps the all-as-one mode, uses a
				' compact date-time format and turns page numbers on.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<received date> - <sender name> - <subject>")
				' No separators at all: a time of 14:07 contributes "1407" directly after the
				' eight date digits.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"yyyyMMddHHmm")
				' DateFormat and TimeFormat hold the date half and the time half of the combined
				' format above.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"DateFormat", "yyyyMMdd")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"TimeFormat", "HHmm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSaveOnceWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "0")
				' One of three branches that switch page numbers on.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "2")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "RMDTX" Then

				' A full set, and the only one that turns AutomaticMode on and enables exception
				' category tagging.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing


				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FilterEmailFrom", "")
				' The only branch that stores "1" for AutomaticMode.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticMode", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRename", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameKeywords", _
						"<received date> - <subject>")
				' MMM is the abbreviated month name, which .NET takes from the current culture.
				' The same moment can therefore render differently on machines with different
				' regional settings.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AutomaticRenameDateTimeFormat", _
						"dd-MMM-yyyy-HH-mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"DateFormat", "dd-MMM-yyyy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"TimeFormat", "HH-mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PromptToSaveOnceWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RawAttachmentsAlwaysWanted", "False")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AccountNameWanted", "False")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeMailboxName", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PageNumbersWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"ExecuteCommandLine", "")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"PaperSize", "7")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"DOSSelectedOption", "0")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionFolderStoreId", "")
				' Category tagging is enabled with the category "Unsuccess", replacing the
				' "(none)" that every other full branch stores.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategoryWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionCategory", "Unsuccess")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressWarningsWanted", "0")
				' Success messages are suppressed, as in the two branches before this one.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
					"ExceptionSuppressSuccessWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"IncludeFailedAttachments", "1")

			ElseIf sUser = "Harbor Lane Legal" Then

				' This user value also triggers the address check at the top on every call.
				' Besides AllowOnOff, written first so that it survives a failed Outlook lookup,
				' the branch stores only the Inbox folder list.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"AllowOnOff", "True")


				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

			ElseIf sUser = "Crate & Carton Inc." Then
				' A full set. The marker assignments match the other branches; only the spacing
				' between the steps differs.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)

				dLine = 10
				sPath = objFolder.FolderPath

				dLine = 12
				sEntryId = objFolder.EntryID

				dLine = 14
				sStoreId = objFolder.StoreID

				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "SaveAll", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "HotkeyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "HotkeyKeystroke", "F3")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "FilterSubjectLineEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "FilterSubjectLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "FilterBodyEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "FilterBody", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "FilterEmailFromEnabled", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "FilterEmailFrom", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "AutomaticMode", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "SavePath", YSUtil_GetUserDefaultFolder(False) & "Saved PDFs\")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "SaveAllAsOneWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "SaveEmailWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "SaveAttachmentsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "IncludeEmailWithAttachments", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "IncludeEmailPosition", "before")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "AutomaticRename", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "AutomaticRenameKeywords", _
						"<received date> - <subject>")
				' The combined format, DateFormat and TimeFormat are written as three independent
				' strings, so changing one does not update the others.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "AutomaticRenameDateTimeFormat", _
				  "yyyy-MM-dd-hh-mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "DateFormat", _
				  "yyyy-MM-dd")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "TimeFormat", "HH-mm")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ImitateOutlookFolders", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PromptToSave", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PromptToSaveOnceWanted", "True")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PostProcess", "1")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PrintWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "RawAttachmentsAlwaysWanted", "False")
				' The only branch that stores "True" for AccountNameWanted.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "AccountNameWanted", "True")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "CompressionLevel", "Default")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PDFVersion", "Default")

				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "RemoveEmailHeaderWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "IncludeMailboxName", "0")
				' One of three branches that switch page numbers on.
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PageNumbersWanted", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExecuteWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExecuteCommandLine", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "PaperSize", "2")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "DOSCommand", "Copy")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "DOSDestinationPath", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "DOSManualOption", "1")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "DOSSelectedOption", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionMoveWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionFolderName", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionFolderEntryId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionFolderStoreId", "")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionCategoryWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionCategory", "(none)")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionSuppressWarningsWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "ExceptionSuppressSuccessWanted", "0")
				SaveSetting(YSUtil_GetAppTitle, m_section, _
				  "IncludeFailedAttachments", "1")

			Else
				' Any user value not matched above gets only the one-item Inbox folder list. All
				' options keep their previous values or stay absent, and the version stamp is
				' still written afterwards.
				dLine = 6
				objOlApp = m_engine.olApp

				objNs = objOlApp.GetNamespace("MAPI")

				dLine = 8
				objFolder = objNs.GetDefaultFolder( _
						Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
				dLine = 10
				sPath = objFolder.FolderPath
				dLine = 12
				sEntryId = objFolder.EntryID
				dLine = 14
				sStoreId = objFolder.StoreID
				dLine = 16

				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderCount", 1)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderName0", sPath)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderEntryId0", sEntryId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderStoreId0", sStoreId)
				SaveSetting(YSUtil_GetAppTitle, m_section, _
						"FolderFullPath0", objFolder.FolderPath)

				objFolder = Nothing
				objNs = Nothing
				objOlApp = Nothing

			End If

			' Stored once the defaults are written, so a start that fails on the way tries again.
			SaveSetting(YSUtil_GetAppTitle, m_section, _
					"SAPDFVersion", Me.Version)

		End If

		' Normal exit, reached both after a restore and when the stamp already matched. Without
		' it, control would fall into PROC_ERR and show an error box on every call.
		Exit Sub

' Reached only through On Error GoTo, with Err still holding the failure that caused the jump.
PROC_ERR:
		' The message reports the progress marker, so it shows the stage that was reached. 2 is
		' the licence check. 4 is the version read, a branch without Outlook, or a flag written
		' before a lookup. 6 is the Outlook application and namespace, 8 the Inbox lookup, and 10
		' to 14 its path and identifiers. 16 is any registry write after those.
		YSUtil_MsgBox("Error occurred at line " & dLine & ".  Reason:" & Err.Description, _
				MsgBoxStyle.OkOnly, _
				"SaveAsPDF.EnsureDefaultSettings")
		' Err.Clear resets the error state before the method returns. The caller sees a normal
		' return, and the partly written settings stay in place until the next restore.
		Err.Clear()
	End Sub

#End Region

End Class
