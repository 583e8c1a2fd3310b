/*
 * Switches one HTML document among three views: a design surface (htmlEditorControl in design
 * mode), a source view (HtmlCodeViewer, a Scintilla control) and a preview (the same editor
 * control with design mode off). Leaving Code view reloads the editor from the source text when
 * either side is marked dirty or no existing file is known, and otherwise reloads from disk.
 * Entering Code view pulls the editor's source, strips the temporary base tag added at load time
 * and tidies the result. The handlers share CurrentViewMode, the pending file name mFileName
 * (consumed once, then cleared), the "Dirty" marker in HtmlCodeViewer.Tag, mSkipTextChanges and
 * _docTypeString. Saving always writes HtmlCodeViewer.Text, so that text must be regenerated from
 * the editor before saving outside Code view.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using HtmlAgilityPack;
using lorbetec;
using HtmlDocument = HtmlAgilityPack.HtmlDocument;

namespace HtmlEditor
{
    public partial class Editor : Form
    {
        #region Menu items event and handler's event
        private void MenuItemBorderNo_Click(object sender, EventArgs e)
        {
            this.htmlEditorControl.SelectionBorderOutside = false;
            UpdateSelectionCommandsState();
        }
        private void MenuItemToolsSpelling_Click(object sender, EventArgs e)
        {
            htmlEditorControl.SpellCheck(false);
        }
        /// <summary>
        /// The menu item's own caption is the block format value handed to the editor, so renaming
        /// the item changes the format it applies; the other style items follow the same pattern.
        /// </summary>
        private void MenuItemFormatStyle1_Click(object sender, System.EventArgs e)
        {
            this.htmlEditorControl.FormatBlock = this.MenuItemFormatStyle1.Text;
            UpdateSelectionCommandsState();
        }

        private void MenuItemFormatStyle2_Click(object sender, System.EventArgs e)
        {
            this.htmlEditorControl.FormatBlock = this.MenuItemFormatStyle2.Text;
            UpdateSelectionCommandsState();
        }

        private void MenuItemFormatStyle3_Click(object sender, System.EventArgs e)
        {
            this.htmlEditorControl.FormatBlock = this.MenuItemFormatStyle3.Text;
            UpdateSelectionCommandsState();
        }

        private void MenuItemFormatStyle4_Click(object sender, System.EventArgs e)
        {
            this.htmlEditorControl.FormatBlock = this.MenuItemFormatStyle4.Text;
            UpdateSelectionCommandsState();
        }

        private void MenuItemFormatPictureProperties_Click(object sender, System.EventArgs e)
        {
            htmlEditorControl.InsertImage(true, null);
            UpdateSelectionCommandsState();
        }

        /// <summary>
        /// Rebuilds the context menu each time it opens. Table items appear only when the selection
        /// is in a table, cell operations are enabled only when a cell element is found, and
        /// merging needs more than one selected cell.
        /// </summary>
        private void contextMenu_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            contextMenuItemCut.Enabled = this.htmlEditorControl.CommandCutEnabled();
            // Copy is also offered when the selection has text, even if the editor's copy command
            // reports itself disabled.
            contextMenuItemCopy.Enabled = this.htmlEditorControl.CommandCopyEnabled() || htmlEditorControl.SelectionText().Length > 0;
            contextMenuItemPaste.Enabled = this.htmlEditorControl.CommandPasteEnabled();
            contextMenuSeparator1.Visible = this.htmlEditorControl.IsSelectionTable();
            // The first separator's Available value serves as the "selection is in a table" flag
            // for all the table items below.
            contextMenuSeparator2.Visible = contextMenuSeparator1.Available;
            contextMenuItemInsertColumn.Visible = contextMenuSeparator1.Available;
            contextMenuItemInsertRow.Visible = contextMenuSeparator1.Available;
            contextMenuItemDeleteColumns.Visible = contextMenuSeparator1.Available;
            contextMenuItemDeleteRows.Visible = contextMenuSeparator1.Available;
            contextMenuItemDeleteCells.Visible = contextMenuSeparator1.Available;
            contextMenuItemMergeCells.Visible = contextMenuSeparator1.Available;
            contextMenuItemSplitCells.Visible = contextMenuSeparator1.Available;
            contextMenuItemTableProperties.Visible = contextMenuSeparator1.Available;
            contextMenuItemCellProperties.Visible = contextMenuSeparator1.Available;
            contextMenuItemInsertRow.Enabled = (htmlEditorControl.GetCellElement(true) != null);
            contextMenuItemInsertColumn.Enabled = contextMenuItemInsertRow.Enabled;
            contextMenuItemDeleteColumns.Enabled = contextMenuItemInsertRow.Enabled;
            contextMenuItemDeleteRows.Enabled = contextMenuItemInsertRow.Enabled;
            contextMenuItemDeleteCells.Enabled = contextMenuItemInsertRow.Enabled;
            contextMenuItemSplitCells.Enabled = contextMenuItemInsertRow.Enabled;
            contextMenuItemCellProperties.Enabled = contextMenuItemInsertRow.Enabled;
            // Merging is enabled only when at least two cells are selected, for example 2 selected
            // cells enable it and 1 does not.
            contextMenuItemMergeCells.Enabled = (htmlEditorControl.SelectedCellsCount() > 1);
            contextMenuItemFont.Visible = htmlEditorControl.FormatEnabled();
            contextMenuItemImagProperties.Visible = htmlEditorControl.GetSelectionControlTag().Equals("IMG",
                  StringComparison.CurrentCultureIgnoreCase);
            // Visible reads false until the menu shows: Available holds what was just set.
            contextMenuSeparator3.Visible = contextMenuItemFont.Available || contextMenuItemImagProperties.Available;
        }

        /// <summary>
        /// Refreshes the View menu on opening: the check mark follows the current view, and word
        /// wrap, folding and navigation items are shown only in Code view.
        /// </summary>
        private void MenuItemView_DropDownOpening(object sender, EventArgs e)
        {
            MenuItemViewDesign.Checked = this.CurrentViewMode == ViewMode.Design;
            MenuItemViewCode.Checked = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewPreview.Checked = this.CurrentViewMode == ViewMode.Preview;
            MenuItemViewSeparator2.Visible = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewWordWrap.Visible = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewSeparator3.Visible = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewSeparator4.Visible = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewFoldAll.Visible = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewUnfoldAll.Visible = this.CurrentViewMode == ViewMode.Code;
            MenuItemViewNavigateBackward.Visible =  this.CurrentViewMode == ViewMode.Code;
            MenuItemViewNavigateForvard.Visible = this.CurrentViewMode == ViewMode.Code;
            if (this.CurrentViewMode == ViewMode.Code)
            {
                // Navigation availability comes from the Scintilla navigation history, so it is
                // read only while the source view is active.
                MenuItemViewNavigateBackward.Enabled = HtmlCodeViewer.DocumentNavigation.CanNavigateBackward;
                MenuItemViewNavigateForvard.Enabled = HtmlCodeViewer.DocumentNavigation.CanNavigateForward;
                MenuItemViewWordWrap.Checked = (HtmlCodeViewer.LineWrap.Mode == ScintillaNet.WrapMode.Word);
            }
            MenuItemViewStatusbar.Checked = statusStrip.Visible;
        }

        /// <summary>
        /// Switches to Preview; when coming from Code view, the editor is first reloaded so the
        /// preview shows the current source.
        /// </summary>
        private void MenuItemViewPreview_Click(object sender, System.EventArgs e)
        {
            // Nothing changes when Preview is already shown, but the status label and menus are
            // still refreshed below.
            if (this.CurrentViewMode != ViewMode.Preview)
            {
                toolStripFormat.Visible = false;
                if (this.CurrentViewMode == ViewMode.Code)
                {
                    HtmlCodeViewer.Visible = false;
                    string HtmlFilename = htmlEditorControl.FileName;
                    // A pending mFileName takes priority over the editor's own FileName and is
                    // cleared here, so it is used only once.
                    if (mFileName.Length > 0)
                    {
                        HtmlFilename = mFileName;
                        mFileName = string.Empty;
                    }
                    // A null or nonexistent path becomes empty, which forces the reload from the
                    // source text below.
                    if (HtmlFilename == null || File.Exists(HtmlFilename) == false)
                        HtmlFilename = "";
                    // The editor is loaded from the source text when either view has unsaved edits
                    // or no file exists on disk; otherwise the file itself is loaded. For example,
                    // typing in Code view sets the Tag to "Dirty", so the edited text is previewed
                    // even though the file exists.
                    if (htmlEditorControl.Dirty || (string)HtmlCodeViewer.Tag == "Dirty" || HtmlFilename.Length == 0)
                    {
                        // Unlike the Design path, the text goes straight to LoadDocument, without
                        // the doctype capture or the temporary base tag.
                        htmlEditorControl.LoadDocument(HtmlCodeViewer.Text);
                        if (htmlEditorControl.Dirty || (string)HtmlCodeViewer.Tag == "Dirty")
                        {
                            // Dirty is set again after loading, so edits made in either view
                            // remain marked unsaved.
                            htmlEditorControl.Dirty = true;
                        }
                    }
                    else
                    {
                        htmlEditorControl.LoadUrl(HtmlFilename);
                    }
                }

                // With the format toolbar hidden, the editor moves up to the toolbar's top and
                // stretches down to the status strip.
                htmlEditorControl.Top = toolStripFormat.Top;
                htmlEditorControl.Height = statusStrip.Top - toolStripFormat.Top;
                // Preview has no context menu; Design reattaches it.
                htmlEditorControl.ContextMenuStrip = null;
                if (htmlEditorControl.IsDesignMode)
                    htmlEditorControl.IsDesignMode = false;
                this.CurrentViewMode = ViewMode.Preview;
            }
            StatusLabelInfo.Text = "Preview";
            this.MenuUpdate();
        }

        /// <summary>
        /// Switches to Design view, reloading the editor from the source text or from disk when
        /// coming from Code view, using the same rules as Preview.
        /// </summary>
        private void MenuItemViewDesign_Click(object sender, System.EventArgs e)
        {
            if (this.CurrentViewMode != ViewMode.Design)
            {
                toolStripFormat.Visible = true;
                // The editor sits below the now visible format toolbar and ends at the status
                // strip.
                htmlEditorControl.Top = toolStripFormat.Top + toolStripFormat.Height;
                htmlEditorControl.Height = statusStrip.Top - toolStripFormat.Top - toolStripFormat.Height;
                if (this.CurrentViewMode == ViewMode.Code)
                {
                    HtmlCodeViewer.Visible = false;
                    string HtmlFilename = htmlEditorControl.FileName;
                    if (mFileName.Length > 0)
                    {
                        HtmlFilename = mFileName;
                        mFileName = string.Empty;
                    }
                    if (HtmlFilename == null || File.Exists(HtmlFilename) == false)
                        HtmlFilename = "";
                    if (htmlEditorControl.Dirty || (string)HtmlCodeViewer.Tag == "Dirty" || HtmlFilename.Length == 0)
                    {
                        // Loading through LoadHtmlContentToEditor keeps the doctype and adds the
                        // temporary base tag, so relative links and images resolve against the
                        // file's folder.
                        this.LoadHtmlContentToEditor(HtmlCodeViewer.Text, HtmlFilename);
                        if (htmlEditorControl.Dirty || (string)HtmlCodeViewer.Tag == "Dirty")
                        {
                            htmlEditorControl.Dirty = true;
                        }
                    }
                    else
                    {
                        // No unsaved edits and an existing file: the file is read again and tidied
                        // through HtmlFileContent, and then shown in both views.
                        htmlEditorControl.FileName = HtmlFilename;
                        HtmlCodeViewer.Text = HtmlFileContent(HtmlFilename);
                        LoadHtmlContentToEditor(HtmlCodeViewer.Text, HtmlFilename);
                    }
                }
                if (!htmlEditorControl.IsDesignMode)
                    htmlEditorControl.IsDesignMode = true;
                // The context menu is attached only in Design view.
                htmlEditorControl.ContextMenuStrip = contextMenu;
                this.CurrentViewMode = ViewMode.Design;
                StatusLabelInfo.Text = "Design";
            }
            this.MenuUpdate();
        }

        /// <summary>
        /// Switches to Code view by regenerating the source from the editor. A null sender marks an
        /// internal call, such as from ReadyStateChanged, which forces a refresh even when Code
        /// view is already shown.
        /// </summary>
        private void MenuItemViewCode_Click(object sender, System.EventArgs e)
        {
            if (sender != null && this.CurrentViewMode == ViewMode.Code)
                return;
            toolStripFormat.Visible = false;
            HtmlCodeViewer.Height = statusStrip.Top - toolStripFormat.Top;
            htmlEditorControl.IsLoaded = true;
            // The editor is put into design mode even when leaving Preview, before its source is
            // read.
            if (!htmlEditorControl.IsDesignMode)
                htmlEditorControl.IsDesignMode = true;
            // Suppresses the TextChanged event caused by the Text assignment below, so generated
            // source is not marked as a user edit.
            this.mSkipTextChanges = true;
            string cont = htmlEditorControl.GetDocumentSource();
            // The temporary base tag added at load time is removed first, so it never reaches the
            // visible or saved source.
            RemoveTempBaseTag(ref cont);
            // Tidying uses the doctype captured in _docTypeString when the document was loaded
            // into the editor.
            TidyParse.Parse(ref cont, _docTypeString, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml);
            HtmlCodeViewer.Text = cont;
            HtmlCodeViewer.Visible = true;
            // Margin 0 is collapsed and margin 2 is given 20 pixels.
            HtmlCodeViewer.Margins.Margin0.Width = 0;
            HtmlCodeViewer.Margins.Margin2.Width = 20;
            this.CurrentViewMode = ViewMode.Code;
            StatusLabelInfo.Text = "Code";
            // Freshly generated source starts with no dirty marker.
            HtmlCodeViewer.Tag = "";
            this.MenuUpdate();
            HtmlCodeViewer.Focus();
        }
        #endregion

        #region user's method
        /// <summary>
        /// Captures the document's doctype string for later tidying, rewrites the doctype through
        /// SetDocType with an empty string, and adds a temporary base tag pointing at the file's
        /// folder when the file exists. An empty filename skips the base tag.
        /// </summary>
        private void LoadHtmlContentToEditor(string htmlContent, string filename)
        {
            _docTypeString = DocTypeClassifier.GetDocTypeString(htmlContent);
            DocTypeClassifier.SetDocType(ref htmlContent, string.Empty);
            if (filename.Length > 0)
            {
                if (File.Exists(filename))
                {
                    string path = Path.GetDirectoryName(filename);
                    if (path.Length > 0)
                        htmlContent = SetBaseTag(htmlContent, path);
                }
            }
            htmlEditorControl.LoadDocument(htmlContent);
        }

        /// <summary>
        /// Adds a base element marked temp="1", whose href is basePath with a trailing backslash,
        /// and returns the document reserialized. For example, "C:\site" becomes href "C:\site\".
        /// An empty basePath returns the input unchanged. The temp attribute is what
        /// RemoveTempBaseTag searches for.
        /// </summary>
        internal static string SetBaseTag(string htmlContent, string basePath)
        {
            if (basePath.Length > 0)
            {
                if (!basePath.EndsWith("\\"))
                    basePath = basePath + "\\";
                HtmlDocument hDoc = new HtmlDocument();
                hDoc.LoadHtml(htmlContent);

                HtmlNode baseLink = hDoc.CreateElement("base");
                baseLink.Attributes.Append("href", basePath);
                baseLink.Attributes.Append("temp", "1");

                HtmlNode h = hDoc.DocumentNode.SelectSingleNode("//head");
                // With no head element, a new head is appended as the last child of the document
                // root, not inside any html element.
                if (h == null)
                {
                    h = hDoc.CreateElement("head");
                    hDoc.DocumentNode.AppendChild(h);
                }
                // The base goes before the first link that has an href, because a base only
                // affects URLs that come after it. The search covers the whole document; a link
                // outside the head that was found gets the base appended to that head instead.
                HtmlNode n = hDoc.DocumentNode.SelectSingleNode("//link[@href]");
                if (n == null || n.ParentNode != h)
                    h.AppendChild(baseLink);
                else
                    h.InsertBefore(baseLink, n);
                // The whole document is reserialized through HtmlAgilityPack, so its formatting
                // may differ from the input.
                htmlContent = hDoc.DocumentNode.WriteContentTo();
            }
            return htmlContent;
        }

        /// <summary>
        /// Removes the first base element carrying a temp attribute. The string is rewritten only
        /// when one is found; otherwise it stays exactly as given, without being reserialized.
        /// </summary>
        internal static void RemoveTempBaseTag(ref string htmlContent)
        {
            HtmlDocument hDoc = new HtmlDocument();
            hDoc.LoadHtml(htmlContent);
            HtmlNode baseTag = hDoc.DocumentNode.SelectSingleNode("//base[@temp]");
            if (baseTag != null)
            {
                HtmlNode parent = baseTag.ParentNode;
                parent.RemoveChild(baseTag);
                htmlContent = hDoc.DocumentNode.WriteContentTo();
            }

        }

        /// <summary>
        /// Reads a file through Utils.LoadHtmlFile, reserializes it and tidies it with the doctype
        /// detected in that same content, not with _docTypeString.
        /// </summary>
        private string HtmlFileContent(string htmlFile)
        {
            string content = string.Empty;
            HtmlDocument hDoc = Utils.LoadHtmlFile(htmlFile);
            content = hDoc.DocumentNode.WriteContentTo();
            TidyParse.Parse(ref content, DocTypeClassifier.GetDocTypeString(content), AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml);
            return content;
        }

        /// <summary>
        /// Gives the source view the editor's size so the two controls occupy the same area when
        /// one replaces the other.
        /// </summary>
        private void Editor_Load(object sender, EventArgs e)
        {
            HtmlCodeViewer.Width = htmlEditorControl.Width;
            HtmlCodeViewer.Height = htmlEditorControl.Height;
        }
        #endregion

        #region user's events

        /// <summary>
        /// Acts only once loading reports "complete". A pending mFileName is loaded into both views
        /// and then cleared, so a later completion does not load the file again.
        /// </summary>
        private void htmlEditorControl_ReadyStateChanged(object sender, quavitra.ReadyStateChangedEventArgs e)
        {
            if (htmlEditorControl.ReadyState == "complete")
            {
                if (mFileName.Length > 0)
                {
                    htmlEditorControl.FileName = mFileName;
                    HtmlCodeViewer.Text = HtmlFileContent(mFileName);
                    LoadHtmlContentToEditor(HtmlCodeViewer.Text, mFileName);
                    mFileName = string.Empty;
                    // Reset caption form
                    UpdateCaption();
                }

                // In Code view, the source is regenerated from what the editor just loaded. The
                // null sender bypasses the early return in MenuItemViewCode_Click.
                if (CurrentViewMode == ViewMode.Code)
                {
                    MenuItemViewCode_Click(null, null);
                    HtmlCodeViewer.Tag = "";
                }
            }
        }

        /// <summary>
        /// Enables menus and toolbar buttons for the current view. Format, Table, Insert and Tools
        /// work only in Design; editing and file new or open are off in Preview; saving works in
        /// Design and Code.
        /// </summary>
        private void MenuUpdate()
        {
            this.MenuItemFormat.Enabled = this.CurrentViewMode == ViewMode.Design;
            this.MenuItemTable.Enabled = this.CurrentViewMode == ViewMode.Design;
            this.MenuItemInsert.Enabled = this.CurrentViewMode == ViewMode.Design;
            this.MenuItemTools.Enabled = this.CurrentViewMode == ViewMode.Design;

            this.MenuItemEditCut.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemEditDelete.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemEditPaste.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemEditRedo.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemEditReplace.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemEditUndo.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemFileNew.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemFileOpen.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemFileSave.Enabled = (this.CurrentViewMode == ViewMode.Design || this.CurrentViewMode == ViewMode.Code);
            this.MenuItemFileSaveAs.Enabled = this.MenuItemFileSave.Enabled;

            // Code is disabled in Preview and Preview is disabled in Code, so through these menu
            // items a switch between them passes through Design.
            this.MenuItemViewCode.Enabled = this.CurrentViewMode != ViewMode.Preview;
            this.MenuItemViewPreview.Enabled = this.CurrentViewMode != ViewMode.Code;

            if (this.CurrentViewMode == ViewMode.Preview)
            {
                toolStripButtonCut.Enabled = false;
                // In Preview, copying stays available whenever the editor allows it or text is
                // selected.
                toolStripButtonCopy.Enabled = htmlEditorControl.CommandCopyEnabled() || htmlEditorControl.SelectionText().Length > 0;
                toolStripButtonPaste.Enabled = false;

                toolStripButtonUndo.Enabled = false;

                toolStripButtonRedo.Enabled = false;

                toolStripButtonInsertImage.Enabled = false;
                toolStripButtonInsertHyperlink.Enabled = false;
                toolStripButtonInsertTable.Enabled = false;
                toolStripButtonNew.Enabled = false;
                toolStripButtonOpen.Enabled = false;
                toolStripButtonSave.Enabled = false;
                toolStripButtonSaveAs.Enabled = false;
                toolStripButtonSpelling.Enabled = false;
            }
            else if (this.CurrentViewMode == ViewMode.Design)
            {
                toolStripButtonInsertTable.Enabled = true;
                toolStripButtonNew.Enabled = true;
                toolStripButtonOpen.Enabled = true;
                toolStripButtonSave.Enabled = true;
                toolStripButtonSaveAs.Enabled = true;
                toolStripButtonSpelling.Enabled = true;
            }
            else if (this.CurrentViewMode == ViewMode.Code)
            {
                toolStripButtonInsertImage.Enabled = false;
                toolStripButtonInsertHyperlink.Enabled = false;
                toolStripButtonInsertTable.Enabled = false;
                toolStripButtonNew.Enabled = true;
                toolStripButtonOpen.Enabled = true;
                toolStripButtonSave.Enabled = true;
                toolStripButtonSaveAs.Enabled = true;
                toolStripButtonSpelling.Enabled = false;
            }

        }

        /// <summary>
        /// Marks the source dirty on user edits. The skip flag is reset after every event, so one
        /// setting of mSkipTextChanges suppresses only the next change.
        /// </summary>
        private void HtmlCodeViewer_TextChanged(object sender, EventArgs e)
        {
            if (!mSkipTextChanges)
            {
                HtmlCodeViewer.Tag = "Dirty";
            }

            mSkipTextChanges = false;
        }

        /// <summary>
        /// Polls UpdateFormatStyles on each tick and stops the timer once it returns true.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            if (this.UpdateFormatStyles())
            {
                timer1.Stop();
            }
        }

        /// <summary>
        /// Applies the chosen font family and keeps the current selection size. Any exception while
        /// building or applying the font is discarded.
        /// </summary>
        private void comboFontName_SelectedIndexChanged(object sender, EventArgs e)
        {
            ToolStripComboBox combo = sender as ToolStripComboBox;
            if (combo != null)
            {
                if (combo.SelectedItem != null)
                {
                    try
                    {
                        System.Drawing.Font selFont = new System.Drawing.Font(combo.SelectedItem.ToString(),
                            htmlEditorControl.SelectionFont.Size);
                        htmlEditorControl.SelectionFont = selFont;
                    }
                    catch { }
                }
            }
        }

        /// <summary>
        /// The item text is parsed with int.Parse, so items must be whole numbers. For example,
        /// "12" gives a 12-point font in the current family.
        /// </summary>
        private void comboFontSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            ToolStripComboBox combo = sender as ToolStripComboBox;
            if (combo != null)
            {
                if (combo.SelectedItem != null)
                {
                    System.Drawing.Font selFont = new System.Drawing.Font(htmlEditorControl.SelectionFont.Name,
                        int.Parse(combo.SelectedItem.ToString()));
                    htmlEditorControl.SelectionFont = selFont;
                }
            }
        }

        private void comboBoxStyle_SelectedIndexChanged(object sender, EventArgs e)
        {
            htmlEditorControl.FormatBlock = toolStripComboBoxStyle.SelectedItem.ToString();
        }

        /// <summary>
        /// Choosing a color and clicking the button part both apply the picker's current color.
        /// Clicking the button reapplies it without opening the dropdown.
        /// </summary>
        private void toolStripColorPickerFontColor_SelectedColorChanged(object sender, EventArgs e)
        {
            htmlEditorControl.SelectionForeColor = toolStripColorPickerFontColor.Color;
        }
        private void toolStripColorPickerFontColor_ButtonPortionClicked(object sender, EventArgs e)
        {
            htmlEditorControl.SelectionForeColor = toolStripColorPickerFontColor.Color;
        }
        /// <summary>
        /// Loads the selection's color into the picker before the dropdown opens, so the picker
        /// starts from what is applied. The highlight picker does the same, and the shading picker
        /// has no such step.
        /// </summary>
        private void toolStripColorPickerFontColor_DropDownOpening(object sender, EventArgs e)
        {
            toolStripColorPickerFontColor.Color = htmlEditorControl.SelectionForeColor;
        }

        private void toolStripColorPickerHighlightColor_ButtonPortionClicked(object sender, EventArgs e)
        {
            htmlEditorControl.SelectionBackColor = toolStripColorPickerHighlightColor.Color;
        }

        private void toolStripColorPickerHighlightColor_SelectedColorChanged(object sender, EventArgs e)
        {
            htmlEditorControl.SelectionBackColor = toolStripColorPickerHighlightColor.Color;
        }

        private void toolStripColorPickerHighlightColor_DropDownOpening(object sender, EventArgs e)
        {
            toolStripColorPickerHighlightColor.Color = htmlEditorControl.SelectionBackColor;
        }

        private void toolStripColorPickerShading_ButtonPortionClicked(object sender, EventArgs e)
        {
            htmlEditorControl.SetSelectionShading(toolStripColorPickerShading.Color);
        }

        private void toolStripColorPickerShading_SelectedColorChanged(object sender, EventArgs e)
        {
            htmlEditorControl.SetSelectionShading(toolStripColorPickerShading.Color);
        }

        /// <summary>
        /// Instead of refreshing the selection commands during the double-click, this starts
        /// timer2. Its first tick does the refresh once and stops the timer, so the refresh happens
        /// after the double-click handler has returned.
        /// </summary>
        private void htmlEditorControl_DoubleClick(object sender, EventArgs e)
        {
            timer2.Start();
        }

        private void timer2_Tick(object sender, EventArgs e)
        {
            UpdateSelectionCommandsState();
            timer2.Stop();
        }

        /// <summary>
        /// Code view prints the source text through Scintilla's printing; the other views print the
        /// rendered document through the editor control. Print and page setup below follow the same
        /// split.
        /// </summary>
        private void MenuItemFilePrintPreview_Click(object sender, EventArgs e)
        {
            if (this.CurrentViewMode == ViewMode.Code)
                HtmlCodeViewer.Printing.PrintPreview();
            else
                htmlEditorControl.Print(true);
        }

        private void MenuItemFilePrint_Click(object sender, EventArgs e)
        {
            if (this.CurrentViewMode == ViewMode.Code)
                HtmlCodeViewer.Printing.Print(true);
            else
                htmlEditorControl.Print(false, "", true);
        }

        private void MenuItemFilePageSetup_Click(object sender, EventArgs e)
        {
            if (this.CurrentViewMode == ViewMode.Code)
                HtmlCodeViewer.Printing.ShowPageSetupDialog();
            else
                htmlEditorControl.PageSetup();
        }

        /// <summary>
        /// A nonzero reply to EM_CANPASTE from the source view's window is taken to mean pasting is
        /// possible.
        /// </summary>
        private bool HtmlCodeViewerPasteEnabled()
        {
            return (SendMessage(HtmlCodeViewer.Handle, EM_CANPASTE, 0, 0) != 0);
        }

        private bool HtmlCodeViewerCopyEnabled()
        {
            return HtmlCodeViewer.Selection.Length > 0;
        }

        private bool HtmlCodeViewerUndoEnabled()
        {
            return HtmlCodeViewer.UndoRedo.CanUndo;
        }

        private bool HtmlCodeViewerRedoEnabled()
        {
            return HtmlCodeViewer.UndoRedo.CanRedo;
        }

        /// <summary>
        /// Sends the given message code to the source view's window with both parameters zero, so
        /// Action must be a message the control handles.
        /// </summary>
        private void HtmlCodeViewerAction(int Action)
        {
            SendMessage(HtmlCodeViewer.Handle, Action, 0, 0);
        }

        private void HtmlCodeViewerDeleteSelected()
        {
            HtmlCodeViewer.Selection.Text = string.Empty;
        }

        private void HtmlCodeViewerSelectAll()
        {
            HtmlCodeViewer.Selection.SelectAll();
        }
        
        /// <summary>
        /// The View menu reads the check mark for this back from statusStrip.Visible when it opens.
        /// </summary>
        private void MenuItemViewStatusbar_Click(object sender, EventArgs e)
        {
            statusStrip.Visible = !statusStrip.Visible;
        }

        /// <summary>
        /// The check mark is toggled first and then decides the wrap mode: checked gives word wrap,
        /// unchecked gives no wrap.
        /// </summary>
        private void MenuItemViewWordWrap_Click(object sender, EventArgs e)
        {
            MenuItemViewWordWrap.Checked = !MenuItemViewWordWrap.Checked;
            if (MenuItemViewWordWrap.Checked)
                HtmlCodeViewer.LineWrap.Mode = ScintillaNet.WrapMode.Word;
            else
                HtmlCodeViewer.LineWrap.Mode = ScintillaNet.WrapMode.None;
        }
        /// <summary>
        /// Colourise(0, -1) styles the whole document first so fold points are current. Then each
        /// expanded fold point is toggled, which collapses every fold. Unfold all toggles only the
        /// collapsed ones.
        /// </summary>
        private void MenuItemViewFoldAll_Click(object sender, EventArgs e)
        {
            HtmlCodeViewer.NativeInterface.Colourise(0, -1);
            foreach (ScintillaNet.Line line in HtmlCodeViewer.Lines)
            {
                if (line.IsFoldPoint && line.FoldExpanded)
                {
                    HtmlCodeViewer.NativeInterface.ToggleFold(line.Number);
                }
            }
        }

        private void MenuItemViewUnfoldAll_Click(object sender, EventArgs e)
        {
            HtmlCodeViewer.NativeInterface.Colourise(0, -1);
            foreach (ScintillaNet.Line line in HtmlCodeViewer.Lines)
            {
                if (line.IsFoldPoint && !line.FoldExpanded)
                {
                    HtmlCodeViewer.NativeInterface.ToggleFold(line.Number);
                }
            }
        }
        /// <summary>
        /// Navigation acts only in Code view. The View menu hides these items in the other views.
        /// </summary>
        private void MenuItemViewNavigateForvard_Click(object sender, EventArgs e)
        {
            if (this.CurrentViewMode == ViewMode.Code)
            {
                HtmlCodeViewer.DocumentNavigation.NavigateForward();
            }
        }

        private void MenuItemViewNavigateBackward_Click(object sender, EventArgs e)
        {
            if (this.CurrentViewMode == ViewMode.Code)
            {
                HtmlCodeViewer.DocumentNavigation.NavigateBackward();
            }
        }

        /// <summary>
        /// The about box is shown modally with ParentForm as owner and disposed when it closes.
        /// </summary>
        private void MenuItemHelpAbout_Click(object sender, EventArgs e)
        {
            using (AboutBox aboutBox = new AboutBox())
            {
                aboutBox.ShowDialog(this.ParentForm);
            }
        }

        /// <summary>
        /// Writes HtmlCodeViewer.Text, not the editor's live document, so outside Code view that
        /// text must be regenerated first, as RequestForSaving does. An empty name hands over to
        /// the save dialog. Both dirty markers are cleared after writing.
        /// </summary>
        private void SaveFile(string filename)
        {
            if (filename.Length == 0)
                SaveFilePrompt(string.Empty );
            else
            {
                string cont = HtmlCodeViewer.Text;
                using (StreamWriter writer = new StreamWriter(filename))
                {
                    writer.Write(cont);
                    writer.Flush();
                    HtmlCodeViewer.Tag = "";
                    htmlEditorControl.Dirty = false;
                }
            }
        }

        /// <summary>
        /// Asks for a file name and writes the source text captured before the dialog opened. On
        /// OK, both dirty markers are cleared and the chosen name becomes the editor's FileName.
        /// The dialog result, including Cancel, is returned to the caller.
        /// </summary>
        private DialogResult SaveFilePrompt(string NewFilename)
        {
            string HtmlUTF8Content = HtmlCodeViewer.Text;
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                Stream fileStream = null;
                dlg.DefaultExt = "html";
                dlg.Title = "Save Html File";
                dlg.AddExtension = true;
                dlg.Filter = "Html files (*.html,*.htm)|*.html;*htm|All files (*.*)|*.*";
                dlg.FilterIndex = 1;
                dlg.RestoreDirectory = true;
                dlg.FileName = NewFilename;
                // The dialog starts in the current file's folder when that file exists on disk.
                if (File.Exists(htmlEditorControl.FileName))
                {
                    string directory = Path.GetDirectoryName(htmlEditorControl.FileName);
                    if (directory != string.Empty)
                        dlg.InitialDirectory = directory;
                }
                DialogResult result = dlg.ShowDialog();
                if (result == DialogResult.OK)
                {
                    if((fileStream = dlg.OpenFile()) != null)
                    {
                        using (StreamWriter writer = new StreamWriter(fileStream))
                        {
                            writer.Write(HtmlUTF8Content);
                            writer.Flush();
                        }
                        // mFileName keeps the chosen name afterwards, so the next view switch or
                        // completed load that checks it will use it and clear it.
                        mFileName = dlg.FileName;
                    }
                    if (fileStream != null)
                        fileStream.Close();
                }
                if (result == DialogResult.OK)
                {
                    HtmlCodeViewer.Tag = "";
                    htmlEditorControl.Dirty = false;
                    htmlEditorControl.FileName = mFileName;
                }
                return result;
            }
        }

        /// <summary>
        /// Offers to save unsaved changes and returns the user's choice or the save outcome. Code
        /// view counts either dirty marker, while other views count only the editor's Dirty flag.
        /// No returns No; Yes with a known name saves in place and returns Yes; Yes without a name
        /// returns the save dialog's OK or Cancel.
        /// </summary>
        private DialogResult RequestForSaving()
        {
            DialogResult res = DialogResult.OK;
            string FileName = htmlEditorControl.FileName;
            // A pending mFileName takes priority over the editor's FileName, matching the
            // view-switch handlers.
            if (mFileName.Length > 0)
                FileName = mFileName;

            string filePath = FileName;
            if (filePath == null || filePath.Length == 0)
                filePath = "New Page";
            string Mesage = string.Format("Do you want to save the changes to {0}?", filePath);
            if (this.CurrentViewMode == ViewMode.Code)
            {
                if ((string)HtmlCodeViewer.Tag == "Dirty" || htmlEditorControl.Dirty)
                {
                    res = MessageBox.Show(Mesage, Program.Title, MessageBoxButtons.YesNoCancel);
                    if (res == DialogResult.Yes)
                    {
                        if (FileName == null || FileName.Length == 0)
                            res = SaveFilePrompt(filePath);
                        else
                            SaveFile(FileName);
                    }
                }
            }
            else if (htmlEditorControl.Dirty)
            {
                res = MessageBox.Show(Mesage, Program.Title, MessageBoxButtons.YesNoCancel);
                if (res == DialogResult.Yes)
                {
                    // Outside Code view the source text is regenerated from the editor, without
                    // the temporary base tag and tidied, because SaveFile and SaveFilePrompt write
                    // HtmlCodeViewer.Text.
                    string HtmlUTF8String = htmlEditorControl.GetDocumentSource();
                    RemoveTempBaseTag(ref HtmlUTF8String);
                    TidyParse.Parse(ref HtmlUTF8String, _docTypeString, AppSettings.DefaultDocType, AppSettings.DefaultUseXhtml);
                    HtmlCodeViewer.Text = HtmlUTF8String;
                    if (FileName == null || FileName.Length == 0)
                        res = SaveFilePrompt(filePath);
                    else
                        SaveFile(FileName);
                }
            }
            // Flags are cleared only for OK: when nothing was dirty, since res starts as OK, or
            // after a successful save through the dialog. For example, a new page in Design with
            // Yes and then a cancelled dialog returns Cancel.
            if (res == DialogResult.OK)
            {
                htmlEditorControl.Dirty = false;
                HtmlCodeViewer.Tag = "";
            }
            return res;
        }

        private void htmlEditorControl_ContentChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Only Cancel keeps the form open; choosing No closes it and discards the changes.
        /// </summary>
        private void Editor_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (RequestForSaving() == DialogResult.Cancel)
                e.Cancel = true;
        }
        #endregion

        #region Unused main's formatting function

        /// <summary>
        /// Removes lines such as an MSHTML GENERATOR meta tag, case-insensitively. The lazy match
        /// stops at the first "/&gt;" followed by CRLF, so the tag must end in "/&gt;" and be
        /// followed by a CRLF line break.
        /// </summary>
        private void RemoveMshtmlGeneratorLines(ref string HtmlSource)
        {
            HtmlSource = Regex.Replace(HtmlSource,
            "<meta name=\"GENERATOR\" content=\"MSHTML .*?/>\r\n",
            "",
            RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// Uses a default title when none is given and offers only .html and .htm files.
        /// </summary>
        private string SelectHtmlFile(string predefinedFilename, string title)
        {
            if (title == null)
                title = "Select HTML File";
            string filter = "Html Files (*.html,*.htm)|*.html;*.htm";
            return SelectFile(filter, predefinedFilename, title);
        }

        /// <summary>
        /// Shows an open-file dialog and returns the chosen path, or null when it is cancelled.
        /// Only the file name part of predefinedFilename is preselected, not its folder.
        /// </summary>
        internal string SelectFile(string filter, string predefinedFilename, string title)
        {
            string fileName = null;
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                if (title != null)
                    dlg.Title = title;
                else
                    dlg.Title = "Select File";
                dlg.Filter = filter;
                dlg.FilterIndex = 1;
                dlg.RestoreDirectory = true;
                if (predefinedFilename != null)
                    dlg.FileName = Path.GetFileName(predefinedFilename);
                if (dlg.ShowDialog() == DialogResult.OK)
                    fileName = dlg.FileName;
            }
            return fileName;
        }
        #endregion

        /// <summary>
        /// The three views that CurrentViewMode switches among; each handler above compares against
        /// these values.
        /// </summary>
        private enum ViewMode
        {
            Design = 0,
            Code = 1,
            Preview = 2
        }
    }
}
