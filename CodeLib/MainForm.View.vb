Imports Crownwood.Magic.Menus
Imports UtilityLibrary.CommandBars
Imports UtilityLibrary.WinControls

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Main view "

    ''' <summary>
    ''' Builds what the designer leaves out: the menu bar, the toolbars in their rebars, the popup
    ''' menus, the code editor, the web host, the docking panels and the list columns, and wires
    ''' every handler to its control or command. Menu and toolbar entries sit at the indices the
    ''' rest of the form, ResetUI and LanguageFile.ApplyLanguage address.
    ''' </summary>
    Private Sub InitializeMainView()
        ' Layout stays suspended until the ResumeLayout(False) at the end, so the dozens of Dock
        ' and Controls.Add calls below are laid out together instead of one at a time.
        Me.SuspendLayout()
        ' DataLoader is built first and given the form; OnRecentMenuClick later relies on it to
        ' show the recent-libraries popup.
        DataLoader = New CatalogManager(Me)

        ' ----- Editors and combos
        tacCode = New ICSharpCode.TextEditor.TextEditorControl()
        ' The editor fills tpCode; it is added to the tab page before its rebar, so the rebar
        ' claims the top edge and the editor gets the rest.
        tacCode.Dock = DockStyle.Fill
        ' The browser fills tpWeb and shares the tab page with sbWeb at the bottom and the web
        ' rebar at the top.
        AxWebBrowser1 = New WebBrowserHost()
        AxWebBrowser1.Dock = DockStyle.Fill
        tcbSearch = New TextComboBox()
        tcbCodeType = New TextComboBox()
        ' DropDownList allows no typed text, so the syntax box can only hold one of the names
        ' loaded on the next line, in the order LibraryConfig.Names gives them.
        tcbCodeType.DropDownStyle = ComboBoxStyle.DropDownList
        tcbCodeType.Items.AddRange(LibraryConfig.Names)
        fcbNotesFont = New FontComboBox()
        tcbNotesSize = New TextComboBox()
        ' Sizes are stored as strings; ApplyNotesSize, attached to SelectionChangeCommitted below,
        ' handles the picked entry.
        tcbNotesSize.Items.AddRange(New Object() {"8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "26", "28", "36", "48", "72"})
        ' The web page editing combos have no toolbar or handler left in the program.
        fcbWebEditFont = New FontComboBox()
        tcbWebEditSize = New TextComboBox()
        ' Runs before any editor handler is attached, so changes it makes to the editor raise no
        ' MarkCodeDirty, UpdateCaretStatus or other editor handler.
        ApplyEditorSettings(tacCode)

        ' ----- Menu bar: File 0, Edit 1, View 2, Tools 3, Window 4, Help 5
        _menuControl = New MenuControl()
        ' Both the menu bar and _reBar dock Top; which one sits above the other is decided by the
        ' SendToBack calls near the end of this method.
        _menuControl.Dock = DockStyle.Top
        ' Built with no click handler so NewCommand attaches nothing; the next line wires
        ' OnRecentMenuClick by hand, and the variable lets the same object be placed in the File
        ' menu.
        Dim recentMenu As MenuCommand = NewCommand("Recent Libraries", Nothing)
        ' A click on this entry pops up _openMenu at the mouse position instead of opening a
        ' submenu.
        AddHandler recentMenu.Click, AddressOf OnRecentMenuClick
        ' Separators are real entries, so they count toward indices: Open... is 0, Backup All is
        ' 5, the recent-libraries entry is 7 and Exit is 9.
        _menuControl.MenuCommands.Add(NewMenu("&File", _
            NewCommand("&Open...", AddressOf PickAndOpenItemClick), _
            NewCommand("&Close Library", AddressOf CloseLibraryClick), _
            NewCommand("&New Library...", AddressOf NewLibraryClick), _
            NewCommand("&Connect...", AddressOf ConnectClick), _
            NewCommand("Close &All", AddressOf CloseAllDocuments), _
            NewCommand("&Backup All", AddressOf BackupAllClick), _
            NewCommand("-", Nothing), _
            recentMenu, _
            NewCommand("-", Nothing), _
            NewCommand("E&xit", AddressOf ExitClick)))
        ' The fourth argument of NewCommand goes to the command's Update event; only Delete
        ' Bookmark gets one here, so UpdateBookmarkMenuState can set its state while the other
        ' entries keep theirs.
        _menuControl.MenuCommands.Add(NewMenu("&Edit", _
            NewCommand("&Add", AddressOf AddNewNode), _
            NewCommand("&Delete", AddressOf DeleteSelectedNode), _
            NewCommand("&Rename", AddressOf BeginNodeLabelEdit), _
            NewCommand("-", Nothing), _
            NewCommand("&Copy", AddressOf CopyNodeClick), _
            NewCommand("&Paste", AddressOf PasteNodeClick), _
            NewCommand("-", Nothing), _
            NewCommand("Add &Bookmark", AddressOf AddBookmark), _
            NewCommand("Delete Bookmark", AddressOf DeleteBookmarkClick, Nothing, AddressOf UpdateBookmarkMenuState), _
            NewCommand("Delete All Bookmarks", AddressOf DeleteAllBookmarksClick), _
            NewCommand("-", Nothing), _
            NewCommand("&Find...", AddressOf InitializeSearch)))
        ' Each toggle has a matching Update handler that sets its check mark, so the mark follows
        ' the panel's real state and not the number of clicks.
        _menuControl.MenuCommands.Add(NewMenu("&View", _
            NewCommand("Contents", AddressOf ToggleTreeViewClick, Nothing, AddressOf UpdateTreeMenuChecked), _
            NewCommand("Picture", AddressOf TogglePictureClick, Nothing, AddressOf UpdatePictureMenuChecked), _
            NewCommand("Search", AddressOf ToggleSearchClick, Nothing, AddressOf UpdateSearchMenuChecked), _
            NewCommand("Bookmark", AddressOf ToggleBookmarkClick, Nothing, AddressOf UpdateBookmarkMenuChecked), _
            NewCommand("-", Nothing), _
            NewCommand("Full Screen", AddressOf ToggleFullScreenClick, Nothing, AddressOf UpdateFullScreenMenuChecked)))
        ' Tools is the fourth menu added, so it sits at index 3, the index the external tool loop
        ' below writes to.
        _menuControl.MenuCommands.Add(NewMenu("&Tools", _
            NewCommand("&Options...", AddressOf ShowOptionsDialog), _
            NewCommand("System &Tray", AddressOf ToggleSysTrayClick), _
            NewCommand("-", Nothing), _
            NewCommand("&Users...", AddressOf ShowUsersClick), _
            NewCommand("Change &Password...", AddressOf ChangePasswordClick), _
            NewCommand("-", Nothing), _
            NewCommand("&Editor Settings...", AddressOf EditorSettingsClick), _
            NewCommand("Default &Syntax...", AddressOf SetDefaultSyntax, Nothing, AddressOf UpdateDefaultSyntaxEnabled)))
        ' External tools from the config's TOOL entries; each Tag is "file|arguments|directory".
        If ToolRegistry.LoadTools() AndAlso ToolRegistry.Tool.Count > 0 Then
            ' The separator is added only when loading succeeded and at least one tool exists, so
            ' an empty tool list leaves the Tools menu ending at Default Syntax.
            _menuControl.MenuCommands(3).MenuCommands.Add(NewCommand("-", Nothing))
            ' AndAlso means Tool.Count is read only after LoadTools returns True.
            For Each tool As ToolEntry In ToolRegistry.Tool
                ' Empty parts keep their separators, so the positions stay fixed: a tool with file
                ' "a.exe", no arguments and directory "C:\T" gets the Tag "a.exe||C:\T".
                _menuControl.MenuCommands(3).MenuCommands.Add(NewCommand(tool.Title, AddressOf RunMenuCommandClick, tool.FileName & "|" & tool.Arguments & "|" & tool.WorkingDirectory))
            Next
        End If
        ' PopulateDatabaseMenu and ClearDatabaseMenu keep the first two entries of this menu.
        _menuControl.MenuCommands.Add(NewMenu("&Window", _
            NewCommand("&Back", AddressOf GoBackClick, Nothing, AddressOf UpdateBackEnabled), _
            NewCommand("&Forward", AddressOf GoForwardClick, Nothing, AddressOf UpdateForwardEnabled)))
        ' Help is index 5; Contents and Search both run ShowHelpFile.
        _menuControl.MenuCommands.Add(NewMenu("&Help", _
            NewCommand("Check for Updates", AddressOf OpenProjectSite), _
            NewCommand("&Contents", AddressOf ShowHelpFile), _
            NewCommand("&Search", AddressOf ShowHelpFile), _
            NewCommand("-", Nothing), _
            NewCommand("Report a &Bug...", AddressOf ReportBugClick), _
            NewCommand("&About...", AddressOf ShowAboutForm)))

        ' ----- Popup menus
        _rootNodeMenu = NewPopup( _
            NewCommand("Open...", AddressOf PickAndOpenItemClick), _
            NewCommand("New Library...", AddressOf NewLibraryClick), _
            NewCommand("-", Nothing), _
            NewCommand("Close All", AddressOf CloseAllDocuments), _
            NewCommand("Backup All", AddressOf BackupAllClick), _
            NewCommand("-", Nothing), _
            NewCommand("Expand All", AddressOf ExpandAllNodes), _
            NewCommand("Collapse All", AddressOf CollapseAllNodes), _
            NewCommand("-", Nothing), _
            NewCommand("Properties...", AddressOf ShowDatabasePropertiesClick), _
            NewCommand("Reload", AddressOf ReloadItems))
        ' Entry indices matter here as in every popup: Expand is 0, Add is 2, Import... is 7 and
        ' Reload is 13, separators included.
        _libraryNodeMenu = NewPopup( _
            NewCommand("Expand", AddressOf ToggleRootNode), _
            NewCommand("-", Nothing), _
            NewCommand("Add", AddressOf AddNewNode), _
            NewCommand("Delete", AddressOf DeleteSelectedNode), _
            NewCommand("-", Nothing), _
            NewCommand("Paste", AddressOf PasteNodeClick), _
            NewCommand("-", Nothing), _
            NewCommand("Import...", AddressOf ImportFiles), _
            NewCommand("Default Syntax...", AddressOf SetDefaultSyntax), _
            NewCommand("Close Library", AddressOf CloseLibraryClick), _
            NewCommand("Backup Library", AddressOf BackupLibraryClick), _
            NewCommand("-", Nothing), _
            NewCommand("Properties...", AddressOf EditItemPropertiesClick), _
            NewCommand("Reload", AddressOf ReloadLibraryClick))
        ' Entries: Add 0, Delete 1, Rename 2, separator 3, Copy 4, Paste 5, then Export...,
        ' Import..., Add Bookmark, Dependencies... and Properties... after another separator.
        CodeItemsMenu = NewPopup( _
            NewCommand("Add", AddressOf AddNewNode), _
            NewCommand("Delete", AddressOf DeleteSelectedNode), _
            NewCommand("Rename", AddressOf BeginNodeLabelEdit), _
            NewCommand("-", Nothing), _
            NewCommand("Copy", AddressOf CopyNodeClick), _
            NewCommand("Paste", AddressOf PasteNodeClick), _
            NewCommand("-", Nothing), _
            NewCommand("Export...", AddressOf ExportTree), _
            NewCommand("Import...", AddressOf ImportFiles), _
            NewCommand("-", Nothing), _
            NewCommand("Add Bookmark", AddressOf AddBookmark), _
            NewCommand("Dependencies...", AddressOf AddDependencies), _
            NewCommand("Properties...", AddressOf EditItemPropertiesClick))
        ' Index 5 is Paste, because the separator at 3 counts, so this popup opens with Paste
        ' greyed out.
        CodeItemsMenu.MenuCommands(5).Enabled = False
        ' View calls lvFile_DoubleClick, the same handler wired to lvFile's DoubleClick below, so
        ' the menu entry and a double-click do the same thing; Reload runs RemoveMissingFiles.
        FileContextMenu = NewPopup( _
            NewCommand("Add...", AddressOf AddFiles), _
            NewCommand("Delete", AddressOf DeleteFromMenu), _
            NewCommand("Rename...", AddressOf EditFileProperties), _
            NewCommand("-", Nothing), _
            NewCommand("Export...", AddressOf ChooseExtractFolder), _
            NewCommand("View", AddressOf lvFile_DoubleClick), _
            NewCommand("-", Nothing), _
            NewCommand("Add Folder...", AddressOf AddFolder), _
            NewCommand("Reload", AddressOf RemoveMissingFiles))
        ' This popup's View entry and FileList's DoubleClick both call OpenSelectedItem.
        ContextMenu = NewPopup( _
            NewCommand("View", AddressOf OpenSelectedItem), _
            NewCommand("Delete", AddressOf OnDeleteClick), _
            NewCommand("Export...", AddressOf ExtractSelected))
        ' Add... and Delete share their handlers with the first two buttons of PictureToolBar.
        PictureContextMenu = NewPopup( _
            NewCommand("Add...", AddressOf AddPictureFiles), _
            NewCommand("Delete", AddressOf DeleteSelectedClick), _
            NewCommand("Rename...", AddressOf EditPictureProperties), _
            NewCommand("-", Nothing), _
            NewCommand("Export...", AddressOf ChoosePictureExtractFolder), _
            NewCommand("View", AddressOf ViewPictureClick))
        ' Each entry calls the same handler as the matching NotesToolBar button, so both routes
        ' edit the notes the same way.
        _notesContextMenu = NewPopup( _
            NewCommand("Undo", AddressOf UndoNotes), _
            NewCommand("Redo", AddressOf RedoNotes), _
            NewCommand("-", Nothing), _
            NewCommand("Cut", AddressOf CutNotes), _
            NewCommand("Copy", AddressOf CopyNotes), _
            NewCommand("Paste", AddressOf PasteNotes), _
            NewCommand("Delete", AddressOf DeleteNotesSelection), _
            NewCommand("-", Nothing), _
            NewCommand("Select All", AddressOf SelectAllNotes))
        ' The code editor's popup keeps the notes popup's layout (ApplyLanguage and
        ' UpdateCodeMenuState address it by index); the editor's own commands serve it.
        ' Each Tag names the command for OnCodeCommandClick, as the code toolbar's tags do.
        _codeContextMenu = NewPopup( _
            NewCommand("Undo", AddressOf OnCodeCommandClick, "tbbCodeUndo"), NewCommand("Redo", AddressOf OnCodeCommandClick, "tbbCodeRedo"), NewCommand("-", Nothing), _
            NewCommand("Cut", AddressOf OnCodeCommandClick, "tbbCodeCut"), NewCommand("Copy", AddressOf OnCodeCommandClick, "tbbCodeCopy"), _
            NewCommand("Paste", AddressOf OnCodeCommandClick, "tbbCodePaste"), NewCommand("Delete", AddressOf OnCodeCommandClick, "tbbCodeDelete"), _
            NewCommand("-", Nothing), NewCommand("Select All", AddressOf OnCodeCommandClick, "tbbCodeSelectAll"))
        ' AddDependencies also serves the main toolbar's Dependencies button and the code items
        ' popup.
        _dependencyContextMenu = NewPopup( _
            NewCommand("Add...", AddressOf AddDependencies), _
            NewCommand("Delete", AddressOf OnDeleteDependencyClick))
        ' Both entries share their handlers with the Edit menu's bookmark commands.
        _bookmarkPopupMenu = NewPopup( _
            NewCommand("Delete", AddressOf DeleteBookmarkClick), _
            NewCommand("Delete All", AddressOf DeleteAllBookmarksClick))
        ' Picture size modes; each Tag is the command's own index (PictureSizeModeClick).
        _pictureSizeMenu = NewPopup( _
            NewCommand("Normal", AddressOf PictureSizeModeClick, 0), _
            NewCommand("Stretch", AddressOf PictureSizeModeClick, 1), _
            NewCommand("Keep Ratio", AddressOf PictureSizeModeClick, 2))
        ' Keep Ratio, index 2 with Tag 2, is the mode checked at startup.
        _pictureSizeMenu.MenuCommands(2).Checked = True
        ' PrintClick, PrintPreviewClick and PageSetupClick each get their own entry.
        PrintPopupMenu = NewPopup( _
            NewCommand("Print", AddressOf PrintClick), _
            NewCommand("Print Preview", AddressOf PrintPreviewClick), _
            NewCommand("Page Setup", AddressOf PageSetupClick))
        ' Created empty; OnRecentMenuClick shows it with whatever entries it holds at the time of
        ' the click.
        _openMenu = NewPopup()
        ' Web page open and save modes (toolbar drop-downs "tbbWebOpenMode" and "tbbWebSaveMode").
        _webOpenModeMenu = NewPopup( _
            NewCommand("Open Address...", AddressOf OpenAddressClick), _
            NewCommand("New Page...", AddressOf NewPageClick))
        ' Tags run opposite to the indices: Save Complete Page is entry 0 with Tag 1, and Save
        ' HTML Only is entry 1 with Tag 0. WebSaveModeClick therefore has to go by Tag and not by
        ' position.
        _webSaveModeMenu = NewPopup( _
            NewCommand("Save Complete Page", AddressOf WebSaveModeClick, 1), _
            NewCommand("Save HTML Only", AddressOf WebSaveModeClick, 0))
        ' Move / copy choice for a dropped or pasted node (Mode, read by CopyNodes).
        _moveCopyMenu = NewPopup( _
            NewCommand("Move Here", AddressOf MoveHereClick), _
            NewCommand("Copy Here", AddressOf CopyHereClick), _
            NewCommand("-", Nothing), _
            NewCommand("Cancel", AddressOf CancelMoveCopyClick))

        ' ----- Main toolbar (indices read by ResetUI, NewLibraryClick, EditorSettingsClick,
        ' SelectPreviousNode/SelectNextNode, TreeKeyDown, InitializeSearch)
        _mainToolBar = NewToolBar( _
            NewItem(ToolBarItemStyle.PushButton, AddressOf PickAndOpenItemClick, "tbbOpenItem", "Open", "Open"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf CloseLibraryClick, "tbbClose", "Close Library", "Close"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf BackupLibraryClick, "tbbBackup", "Backup Library", "Backup"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf NewLibraryClick, "tbbNew", "New Library", "New"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AddNewNode, "tbbAdd", "Add Item", "Add"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf DeleteSelectedNode, "tbbDelete", "Delete", "Delete"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf SelectPreviousNode, "tbbPrevious", "Previous Item", "Up"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf SelectNextNode, "tbbNext", "Next Item", "Down"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf GoBackClick, "tbbBack", "Back", "Back"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf GoForwardClick, "tbbForward", "Forward", "Forward"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AddBookmark, "tbbBookmark", "Add Bookmark", "Bookmark"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AddDependencies, "tbbDependencies", "Dependencies", "Dependencies"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf EditorSettingsClick, "tbbSettings", "Editor Settings", "Settings"), _
            NewItem(ToolBarItemStyle.DropDownButton, AddressOf ShowToolBarMenu, "tbbOpen", "Recent Libraries", "Recent"), _
            NewComboItem(tcbSearch, "Search"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf InitializeSearch, "tbbSearch", "Search...", "Search"))
        ' Counting separators, items 8 to 11 are Previous Item, Next Item, Back and Forward, so
        ' the main toolbar starts with its four navigation buttons disabled.
        For i As Integer = 8 To 11
            _mainToolBar.Items(i).Enabled = False
        Next
        ' The toolbar becomes a band of _reBar, which is then docked to the top of the form.
        _reBar.Bands.Add(_mainToolBar)
        _reBar.Dock = DockStyle.Top

        ' ----- Code editor toolbar (indices read by UpdateCodeMenuState)
        CodeToolBar = NewToolBar( _
            NewItem(ToolBarItemStyle.PushButton, AddressOf SaveCodeToDatabase, "tbbSaveCode", "Save", "Save"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewComboItem(tcbCodeType, "Syntax"))
        ' Items 4 to 10: undo, redo, cut, copy, paste and delete, served by the editor's own commands.
        For Each item As ToolBarItem In New ToolBarItem() { _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OnCodeCommandClick, "tbbCodeUndo", "Undo", "Undo"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OnCodeCommandClick, "tbbCodeRedo", "Redo", "Redo"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OnCodeCommandClick, "tbbCodeCut", "Cut", "Cut"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OnCodeCommandClick, "tbbCodeCopy", "Copy", "Copy"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OnCodeCommandClick, "tbbCodePaste", "Paste", "Paste"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OnCodeCommandClick, "tbbCodeDelete", "Delete", "Delete")}
            ' Appending after NewToolBar keeps Save, the separator and the syntax combo at 0 to 2.
            ' There is no Select All button; tbbCodeSelectAll is reached only through the editor's
            ' popup.
            CodeToolBar.Items.Add(item)
        Next
        ' _codeReBar holds the code toolbar as its single band and docks to the top of the code
        ' tab.
        _codeReBar.Bands.Add(CodeToolBar)
        _codeReBar.Dock = DockStyle.Top
        ' WinForms docks controls in reverse order of addition, so _codeReBar, added after the
        ' editor, takes the top strip first and the Fill editor gets what is left.
        tpCode.Controls.Add(tacCode)
        tpCode.Controls.Add(_codeReBar)

        ' ----- Notes toolbar (indices read by UpdateMenuState, UpdateToolBarState, ShowNotesPrintMenu)
        NotesToolBar = NewToolBar( _
            NewItem(ToolBarItemStyle.PushButton, AddressOf SaveNotes, "tbbSaveNotes", "Save", "Save"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf OpenDocument, "tbbOpenNotes", "Open...", "Open"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ShowNotesPrintMenu, "tbbPrintNotes", "Print", "Print"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf UndoNotes, "tbbUndo", "Undo", "Undo"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf RedoNotes, "tbbRedo", "Redo", "Redo"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf CutNotes, "tbbCut", "Cut", "Cut"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf CopyNotes, "tbbCopy", "Copy", "Copy"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf PasteNotes, "tbbPaste", "Paste", "Paste"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf DeleteNotesSelection, "tbbDeleteText", "Delete", "Delete"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewComboItem(fcbNotesFont, "Font"), _
            NewComboItem(tcbNotesSize, "Size"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf MakeNotesBold, "tbbBold", "Bold", "Bold"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf MakeNotesItalic, "tbbItalic", "Italic", "Italic"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf MakeNotesUnderline, "tbbUnderline", "Underline", "Underline"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ChooseNotesColor, "tbbColor", "Color", "Color"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AlignNotesLeft, "tbbLeft", "Align Left", "Left"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AlignNotesCenter, "tbbCenter", "Center", "Center"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AlignNotesRight, "tbbRight", "Align Right", "Right"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ToggleNotesBullets, "tbbBullets", "Bullets", "Bullets"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ShowNotesFindWindow, "tbbFind", "Find...", "Find"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf InsertDateTime, "tbbDate", "Insert Date/Time", "Date"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf PasteImage, "tbbPasteImage", "Paste Image", "Image"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ResetNotesFormatting, "tbbPlain", "Clear Formatting", "Plain"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf SaveDocumentAs, "tbbSaveAs", "Save As...", "SaveAs"))
        ' The notes toolbar has 29 items; for example Bold is 14 and Bullets is 22, which is why
        ' any inserted button shifts every index that UpdateMenuState and the other readers use.
        _notesReBar.Bands.Add(NotesToolBar)
        _notesReBar.Dock = DockStyle.Top
        ' Only the rebar is added here; it is added after whatever tpNotes already holds, so it
        ' docks before those controls.
        tpNotes.Controls.Add(_notesReBar)

        ' ----- Web page toolbar (indices read by SetToolBarState, OpenAddressClick, NewPageClick,
        ' PrepareDocumentForSave, PositionLogo, PrintPage)
        _webToolBar = NewToolBar( _
            NewItem(ToolBarItemStyle.DropDownButton, AddressOf ShowToolBarMenu, "tbbWebOpenMode", "Open Page", "Open"), _
            NewItem(ToolBarItemStyle.DropDownButton, AddressOf ShowToolBarMenu, "tbbWebSaveMode", "Save Page", "Save"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ConfirmDeletePage, "tbbWebDelete", "Delete Page", "Delete"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ExportPage, "tbbWebExport", "Export Page...", "Export"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf RefreshPage, "tbbWebRefresh", "Refresh", "Refresh"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ToggleFullScreen, "tbbWebFullScreen", "Full Screen", "FullScreen"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf EditPageDetails, "tbbWebDetails", "Page Properties...", "Properties"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf PrintPage, "tbbWebPrint", "Print", "Print"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf EditPageSource, "tbbWebEdit", "Edit Page", "Edit"))
        ' Web toolbar indices: open mode 0, save mode 1, Delete 2, Export 3, Refresh 4, Full
        ' Screen 6, Properties 7, Print 8 and Edit 10.
        _webReBar.Bands.Add(_webToolBar)
        _webReBar.Dock = DockStyle.Top
        sbWeb.Dock = DockStyle.Bottom
        ' Added in the order browser, status bar, rebar, so the rebar docks top first, sbWeb docks
        ' bottom next and the browser fills the space between.
        tpWeb.Controls.Add(AxWebBrowser1)
        tpWeb.Controls.Add(sbWeb)
        tpWeb.Controls.Add(_webReBar)

        ' ----- Picture toolbar (indices read by LoadCodeTables, EditPictureClick, ShowPicturePrintMenu)
        PictureToolBar = NewToolBar( _
            NewItem(ToolBarItemStyle.PushButton, AddressOf AddPictureFiles, "tbbPicAdd", "Add Pictures...", "Add"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf DeleteSelectedClick, "tbbPicDelete", "Delete Picture", "Delete"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf EditPictureClick, "tbbPicEdit", "Edit Picture", "Edit"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf CaptureScreen, "tbbCaptureScreen", "Capture Screen", "Capture"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf CaptureRegion, "tbbCaptureRegion", "Capture Region", "Region"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf ShowPicturePrintMenu, "tbbPicPrint", "Print", "Print"), _
            NewItem(ToolBarItemStyle.Separator, Nothing, "", ""), _
            NewItem(ToolBarItemStyle.DropDownButton, AddressOf ShowToolBarMenu, "tbbPicMode", "Size Mode", "Zoom"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf NextPictureSizeModeClick, "tbbPicZoom", "Next Size Mode", "ZoomNext"), _
            NewItem(ToolBarItemStyle.PushButton, AddressOf NextPictureClick, "tbbPicNext", "Next Picture", "Down"))
        ' Picture toolbar indices: Add 0, Delete 1, Edit 3, Capture Screen 4, Capture Region 5,
        ' Print 6, size-mode drop-down 8, next size mode 9 and next picture 10.
        _pictureReBar.Bands.Add(PictureToolBar)
        _pictureReBar.Dock = DockStyle.Top
        ' Same order rule as the other tabs: the list goes in before its rebar so the rebar keeps
        ' the top of panelPicList.
        panelPicList.Controls.Add(PictureList)
        panelPicList.Controls.Add(_pictureReBar)

        ' Adding _reBar before _menuControl alone would put the menu bar at the very top; the
        ' SendToBack calls below set the final order anyway.
        Me.Controls.Add(_reBar)
        Me.Controls.Add(_menuControl)

        ' ----- List columns (LanguageFile.ApplyLanguage and ResizeListColumns address them)
        AddColumns(lvDependencies, "Node")
        AddColumns(lvChildParent, "Node", "Date Added")
        AddColumns(lvSearch, "Node", "Library", "Date Added")
        AddColumns(lvBookmarks, "Node", "Library", "Date Added")
        AddColumns(lvFile, "File Name", "Modified", "Date Added", "Size")
        AddColumns(FileList, "File Name", "Modified", "Size", "Compressed", "Ratio", "Path")
        AddColumns(PictureList, "File Name")
        ' The Tags are plain strings set here; lvSearch, lvBookmarks and PictureList get none in
        ' this method.
        lvChildParent.Tag = "lvChildParent"
        lvDependencies.Tag = "lvDependencies"
        lvFile.Tag = "lvFile"
        ' FileList's Tag is "lvView", not its own name.
        FileList.Tag = "lvView"
        ' These four controls become the contents of the docking panels created below, so each is
        ' set to fill its panel.
        lvSearch.Dock = DockStyle.Fill
        lvBookmarks.Dock = DockStyle.Fill
        tvCodeItems.Dock = DockStyle.Fill
        panelRight.Dock = DockStyle.Fill

        ' ----- Docking panels; Contents order 0 picture, 1 contents, 2 search, 3 bookmark
        DockManager = New Crownwood.Magic.Docking.DockingManager(Me)
        _pictureContent = New Crownwood.Magic.Docking.Content(panelRight, "Picture")
        _pictureContent.Dock = DockStyle.Right
        DockManager.Contents.Add(_pictureContent)
        _codeItemsContent = New Crownwood.Magic.Docking.Content(tvCodeItems, "Contents")
        _codeItemsContent.Dock = DockStyle.Left
        DockManager.Contents.Add(_codeItemsContent)
        _searchContent = New Crownwood.Magic.Docking.Content(lvSearch, "Search")
        _searchContent.Dock = DockStyle.Bottom
        ' The search and bookmark panels both dock Bottom with a 200 by 100 display size, so each
        ' opens 100 pixels high.
        _searchContent.DisplaySize = New Size(200, 100)
        DockManager.Contents.Add(_searchContent)
        _bookmarksPanel = New Crownwood.Magic.Docking.Content(lvBookmarks, "Bookmark")
        _bookmarksPanel.Dock = DockStyle.Bottom
        _bookmarksPanel.DisplaySize = New Size(200, 100)
        DockManager.Contents.Add(_bookmarksPanel)
        ' Only the Contents panel is watched, so property changes on the picture, search or
        ' bookmark panels reach no handler here.
        AddHandler _codeItemsContent.PropertyChanged, AddressOf OnContentPropertyChanged
        ' The menu bar, the toolbar and the status bar keep the window's edges; the panels dock inside them.
        _reBar.SendToBack()
        ' SendToBack moves a control to the end of the collection, and the last control docks
        ' first. With the calls in this order sbMain docks first at the bottom, then the menu bar
        ' takes the top edge, then _reBar sits just under it.
        _menuControl.SendToBack()
        sbMain.SendToBack()

        ' ----- Form, tray and printing
        AddHandler Me.Closing, AddressOf OnFormClosing
        ' PositionLogo runs on every form resize; it is among the readers of the web toolbar's
        ' indices.
        AddHandler Me.Resize, AddressOf PositionLogo
        AddHandler miSysShow.Click, AddressOf OnTrayRestoreClick
        AddHandler miSysExit.Click, AddressOf OnExitClick
        AddHandler pbLogo.Paint, AddressOf PaintLogoBackground
        ' The web rebar's position is reset whenever the web tab resizes.
        AddHandler tpWeb.Resize, AddressOf ResetWebReBarLocation
        ' The splitters save their state on Click, not on a move event.
        AddHandler SplitterPic.Click, AddressOf SaveSplitterPicState
        AddHandler SplitterPicList.Click, AddressOf SaveSplitterPicListState
        ' The notes document gets begin, end and page handlers, while picPrintDocument below has
        ' only a PrintPage handler.
        AddHandler notesPrintDocument.BeginPrint, AddressOf OnBeginPrint
        AddHandler notesPrintDocument.EndPrint, AddressOf OnEndPrint
        AddHandler notesPrintDocument.PrintPage, AddressOf OnNotesPrintPage
        AddHandler picPrintDocument.PrintPage, AddressOf OnPicturePrintPage
        ' Mono's preview leaves its PreviewPrintController on the document, so later prints made
        ' no job; a standard one is put back when the preview closes.
        AddHandler PrintPreviewDialog1.FormClosed, AddressOf OnPrintPreviewClosed
        ' OnContentTabChanged runs when tbContent switches tabs.
        AddHandler tbContent.SelectionChanged, AddressOf OnContentTabChanged

        ' ----- Tree
        AddHandler tvCodeItems.BeforeSelect, AddressOf OnCodeItemsBeforeSelect
        ' The tree's AfterSelect has two handlers, and .NET calls them in the order they were
        ' added: OnCodeItemsAfterSelect first, then OnCodeItemsSelect.
        AddHandler tvCodeItems.AfterSelect, AddressOf OnCodeItemsAfterSelect
        AddHandler tvCodeItems.AfterSelect, AddressOf OnCodeItemsSelect
        AddHandler tvCodeItems.AfterLabelEdit, AddressOf HandleNodeLabelEdit
        AddHandler tvCodeItems.MouseDown, AddressOf TreeMouseDown
        ' The KeyDown pair runs in order too: TreeKeyDown before HandleNavigationKeys.
        AddHandler tvCodeItems.KeyDown, AddressOf TreeKeyDown
        AddHandler tvCodeItems.KeyDown, AddressOf HandleNavigationKeys
        ' ItemDrag starts a drag; DragEnter, DragOver and DragDrop then handle it over the tree,
        ' and DragLeave clears the highlight when the pointer leaves without dropping.
        AddHandler tvCodeItems.ItemDrag, AddressOf HandleItemDrag
        AddHandler tvCodeItems.DragEnter, AddressOf TreeDragEnter
        AddHandler tvCodeItems.DragOver, AddressOf TreeDragOver
        AddHandler tvCodeItems.DragDrop, AddressOf TreeDragDrop
        AddHandler tvCodeItems.DragLeave, AddressOf ResetDragHighlight

        ' ----- Search, bookmarks, dependencies, child items
        AddHandler tcbSearch.KeyDown, AddressOf OnSearchKeyDown
        AddHandler tcbSearch.KeyUp, AddressOf NormalizeSearchText
        ' Search results and bookmarks open their node the same way, by double-click or through
        ' OnListEnterKey.
        For Each lv As ListViewEx In New ListViewEx() {lvSearch, lvBookmarks}
            AddHandler lv.DoubleClick, AddressOf SelectTreeNode
            AddHandler lv.KeyDown, AddressOf OnListEnterKey
        Next
        ' lvBookmarks now has two KeyDown handlers, OnListEnterKey from the loop above first and
        ' DeleteBookmarks second.
        AddHandler lvBookmarks.KeyDown, AddressOf DeleteBookmarks
        AddHandler lvBookmarks.MouseUp, AddressOf ShowBookmarkContextMenu
        AddHandler lvDependencies.MouseUp, AddressOf ShowDependencyContextMenu
        AddHandler lvDependencies.MouseDoubleClick, AddressOf OnDependencyDoubleClick
        AddHandler lvDependencies.KeyDown, AddressOf HandleDependencyKeyDown
        AddHandler lvDependencies.KeyUp, AddressOf OnDependencyKeyUp
        ' All six lists share one resize handler and one mouse-move handler, which receive the
        ' list as sender.
        For Each lv As ListViewEx In New ListViewEx() {lvSearch, lvBookmarks, lvDependencies, lvChildParent, lvFile, FileList}
            AddHandler lv.Resize, AddressOf ResizeListColumns
            AddHandler lv.MouseMove, AddressOf OnListMouseMove
        Next

        ' ----- Files tab and archive contents
        AddHandler lvFile.MouseUp, AddressOf ShowFileContextMenu
        AddHandler lvFile.DoubleClick, AddressOf lvFile_DoubleClick
        ' Two KeyDown handlers again, running in order: DeleteSelectedFiles, then
        ' OpenSelectedFile.
        AddHandler lvFile.KeyDown, AddressOf DeleteSelectedFiles
        AddHandler lvFile.KeyDown, AddressOf OpenSelectedFile
        AddHandler lvFile.SelectedIndexChanged, AddressOf ClearListView
        AddHandler lvFile.DragEnter, AddressOf FilesDragEnter
        AddHandler lvFile.DragDrop, AddressOf FilesDragDrop
        ' FileList also gets two KeyDown handlers, OnListKeyDown before OnArchiveListKeyDown.
        AddHandler FileList.MouseUp, AddressOf OnListMouseUp
        AddHandler FileList.KeyDown, AddressOf OnListKeyDown
        AddHandler FileList.KeyDown, AddressOf OnArchiveListKeyDown
        AddHandler FileList.DoubleClick, AddressOf OpenSelectedItem

        ' ----- Pictures
        AddHandler PictureList.MouseUp, AddressOf ShowPictureContextMenu
        AddHandler PictureList.KeyUp, AddressOf PictureListKeyUp
        AddHandler PictureList.KeyDown, AddressOf ListEnterKeyDown
        AddHandler PictureList.Click, AddressOf PreviewSelectedPicture
        ' PictureList shares FilesDragEnter with lvFile, but dropped files go to PictureDragDrop
        ' instead of FilesDragDrop.
        AddHandler PictureList.DragEnter, AddressOf FilesDragEnter
        AddHandler PictureList.DragDrop, AddressOf PictureDragDrop

        ' ----- Notes editor
        AddHandler rtbNotes.MouseUp, AddressOf ShowNotesContextMenu
        AddHandler rtbNotes.MouseUp, AddressOf OnNotesMouseUp
        AddHandler rtbNotes.MouseDown, AddressOf SyncFontBox
        AddHandler rtbNotes.MouseMove, AddressOf OnNotesMouseMove
        AddHandler rtbNotes.KeyDown, AddressOf OnNotesKeyDown
        AddHandler rtbNotes.KeyUp, AddressOf OnNotesKeyUp
        ' SetSuppressKeys runs each time the notes box gets focus.
        AddHandler rtbNotes.Enter, AddressOf SetSuppressKeys
        AddHandler rtbNotes.LinkClicked, AddressOf OnLinkClicked
        AddHandler rtbNotes.DragEnter, AddressOf OnNotesDragEnter
        AddHandler rtbNotes.DragDrop, AddressOf OnNotesDragDrop
        AddHandler fcbNotesFont.SelectionChangeCommitted, AddressOf ApplyNotesFont
        AddHandler tcbNotesSize.SelectionChangeCommitted, AddressOf ApplyNotesSize

        ' ----- Code editor
        AddHandler tcbCodeType.SelectionChangeCommitted, AddressOf ApplyCodeSyntax
        ' The handler hangs on the Document object the editor holds right now.
        AddHandler tacCode.Document.DocumentChanged, AddressOf MarkCodeDirty
        ' Caret events come from the active text area's caret, so UpdateCaretStatus and
        ' UpdateInsertModeStatus follow that area only.
        AddHandler tacCode.ActiveTextAreaControl.Caret.PositionChanged, AddressOf UpdateCaretStatus
        AddHandler tacCode.ActiveTextAreaControl.Caret.CaretModeChanged, AddressOf UpdateInsertModeStatus
        AddHandler tacCode.Enter, AddressOf RefreshStatusBar
        AddHandler tacCode.MouseUp, AddressOf ShowEditorContextMenu
        AddHandler tacCode.KeyDown, AddressOf HandleShortcutKeys

        ' False resumes layout without forcing an immediate one; the form lays out when it next
        ' needs to.
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Separators are made here as commands with text "-" and no handlers. A Nothing handler is
    ''' simply not attached, and the Tag is set either way, to Nothing when no tag is given.
    ''' </summary>
    Private Shared Function NewCommand(ByVal text As String, ByVal onClick As EventHandler, Optional ByVal tag As Object = Nothing, Optional ByVal onUpdate As EventHandler = Nothing) As MenuCommand
        Dim command As New MenuCommand(text)
        If Not onClick Is Nothing Then AddHandler command.Click, onClick
        If Not onUpdate Is Nothing Then AddHandler command.Update, onUpdate
        ' Tags hold mixed types: Integers for picture size modes and web save modes, and Strings
        ' for editor commands and external tools.
        command.Tag = tag
        Return command
    End Function

    ''' <summary>
    ''' ParamArray keeps argument order, so each command's position in the call is its index in the
    ''' menu.
    ''' </summary>
    Private Shared Function NewMenu(ByVal text As String, ByVal ParamArray commands() As MenuCommand) As MenuCommand
        Dim menu As New MenuCommand(text)
        For Each command As MenuCommand In commands
            menu.MenuCommands.Add(command)
        Next
        Return menu
    End Function

    ''' <summary>
    ''' Called with no arguments it returns an empty popup, which is how _openMenu starts.
    ''' </summary>
    Private Shared Function NewPopup(ByVal ParamArray commands() As MenuCommand) As PopupMenu
        Dim menu As New PopupMenu()
        For Each command As MenuCommand In commands
            menu.MenuCommands.Add(command)
        Next
        Return menu
    End Function

    ''' <summary>
    ''' Items keep the order of the arguments, which sets the indices other methods read.
    ''' </summary>
    Private Shared Function NewToolBar(ByVal ParamArray items() As ToolBarItem) As ToolBarEx
        Dim bar As New ToolBarEx()
        For Each item As ToolBarItem In items
            bar.Items.Add(item)
        Next
        Return bar
    End Function

    ''' <summary>
    ''' The button image comes from the ToolBarImages resources; a missing image leaves the button
    ''' with its tooltip only.
    ''' </summary>
    Private Shared Function NewItem(ByVal style As ToolBarItemStyle, ByVal onClick As EventHandler, ByVal tag As String, ByVal tooltip As String, Optional ByVal imageName As String = "") As ToolBarItem
        ' Separators pass no image name, so they skip the lookup and get Nothing.
        Dim image As Image = Nothing
        If imageName <> "" Then
            Try
                ' Any exception from GetBitmap is swallowed, and image stays Nothing.
                image = GetBitmap(imageName)
            Catch ex As Exception
            End Try
        End If
        ' Tag, tooltip, handler and image are all passed to CreateToolBarItem along with a new
        ' ToolBarItem.
        Return CreateToolBarItem(New ToolBarItem(), style, onClick, tag, tooltip, image)
    End Function

    ''' <summary>
    ''' A combo item gets no click handler; the combo's own events are wired separately in
    ''' InitializeMainView.
    ''' </summary>
    Private Shared Function NewComboItem(ByVal combo As ComboBox, ByVal tooltip As String) As ToolBarItem
        Dim item As New ToolBarItem()
        item.Style = ToolBarItemStyle.ComboBox
        item.ComboBox = combo
        item.ToolTip = tooltip
        Return item
    End Function

    ''' <summary>
    ''' Every column starts 100 pixels wide and left-aligned, whatever its content.
    ''' </summary>
    Private Shared Sub AddColumns(ByVal list As ListView, ByVal ParamArray titles() As String)
        For Each title As String In titles
            list.Columns.Add(title, 100, HorizontalAlignment.Left)
        Next
    End Sub

    ''' <summary>
    ''' Cursor.Position is in screen coordinates, so the popup opens where the pointer is, whichever
    ''' control it is over.
    ''' </summary>
    Private Sub OnRecentMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        DataLoader.ShowPopupMenu(_openMenu, Cursor.Position)
    End Sub

    ''' <summary>
    ''' The code editor's commands, named by the Tag of the menu command or toolbar button. Each is
    ''' followed by UpdateCodeMenuState, so the buttons follow its result.
    ''' </summary>
    Private Sub OnCodeCommandClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The clipboard handler is fetched for every command, even Undo and Redo, which call the
        ' editor itself.
        Dim codeEdit As ICSharpCode.TextEditor.TextAreaClipboardHandler = tacCode.ActiveTextAreaControl.TextArea.ClipboardHandler
        ' sender is an Object, so sender.Tag is bound at run time and works for both MenuCommand
        ' and ToolBarItem. A Nothing Tag becomes "" through CStr and matches no case.
        Select Case CStr(sender.Tag)
            Case "tbbCodeUndo" : tacCode.Undo()
            Case "tbbCodeRedo" : tacCode.Redo()
            ' The clipboard handler's methods have event-handler signatures, so sender and e are
            ' passed straight through.
            Case "tbbCodeCut" : codeEdit.Cut(sender, e)
            Case "tbbCodeCopy" : codeEdit.Copy(sender, e)
            Case "tbbCodePaste" : codeEdit.Paste(sender, e)
            Case "tbbCodeDelete" : codeEdit.Delete(sender, e)
            Case "tbbCodeSelectAll" : codeEdit.SelectAll(sender, e)
        End Select
        ' Runs even when no case matched, so the buttons are refreshed after every click.
        UpdateCodeMenuState()
    End Sub

    Private Sub OnPrintPreviewClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' StandardPrintController prints without a status dialog and goes to whichever
        ' PrintDocument the preview holds when it closes.
        PrintPreviewDialog1.Document.PrintController = New System.Drawing.Printing.StandardPrintController()
    End Sub

#End Region

End Class
