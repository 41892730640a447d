' Lets the user customise a WinForms ToolStrip in a dialog: they choose which items show and in
' what order, and the resulting layout is kept as a semicolon-separated list of item names and
' "separator" tokens. Assigning the ToolStrip property captures the strip's items as the Reset
' defaults, reads any stored layout keyed by the strip's Name and, if AutoSaveRestore is on,
' applies it through RestoreSettings. ShowDialog, which also runs when the strip is double-clicked
' on an empty area, fills the dialog's two lists from the strip. It then rebuilds the strip from
' the user's choice or from the defaults, rewrites the layout string and saves it. Every rebuild
' hides all items, removes the separators, then re-appends the chosen items as visible in order.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Brarevia.NetToolStripCustomize

''' <summary>
''' The Component base class lets the Windows Forms designer place it in a form's component tray,
''' and DefaultEvent makes ShowDialogAfter the handler generated by a designer double-click.
''' </summary>
<ToolboxBitmap(GetType(NetToolStripCustomize), "NetToolStripCustomize.bmp")> _
<DefaultProperty("ToolStrip"), DefaultEvent("ShowDialogAfter")> _
Public Class NetToolStripCustomize
   Inherits System.ComponentModel.Component

   ' localization strings

   Public Enum NetToolStripCustomizeStrings
      ''' <summary>
      ''' Each enum value is the index of its text in sStrings, so the order of the array below must
      ''' match these numbers.
      ''' </summary>
      MoveUp = 0
      MoveDown = 1
      Apply = 2
      Cancel = 3
      Reset = 4
      AvailableItems = 5
      CurrentItems = 6
      Separator = 7
      Add = 8
      Remove = 9
      DialogTitle = 10
      WarningMessage = 11
   End Enum
   ''' <summary>
   ''' The text is shared by every instance, so Localize changes the dialog text for all customisers
   ''' in the process.
   ''' </summary>
   Private Shared sStrings() As String _
      = {"Move Up", _
         "Move Down", _
         "Apply", _
         "Cancel", _
         "Reset", _
         "Available ToolStrip Items:", _
         "Current ToolStrip Items:", _
         "separator", _
         "Add", _
         "Remove", _
         "Customize ToolStrip", _
         "Save/Restore settings are disabled when running in VisualStudio designer! To change this value, set Autosaverestore to True."}
   <Description("Localize any text displayed by the ToolStrip customization dialog.")> _
   Public Shared Sub Localize(ByVal iString As NetToolStripCustomizeStrings, ByVal sText As String)
      ' The enum value is used directly as the array index, so a value cast from outside the range
      ' 0 to 11 throws IndexOutOfRangeException.
      sStrings(iString) = sText
   End Sub
   <Description("Reset all current localization strings to default language (english).")> _
   Public Shared Sub LocalizeReset()
      ' Restores the same English texts that sStrings starts with, one index at a time.
      sStrings(NetToolStripCustomizeStrings.AvailableItems) = "Available ToolStrip Items:"
      sStrings(NetToolStripCustomizeStrings.CurrentItems) = "Current ToolStrip Items:"
      sStrings(NetToolStripCustomizeStrings.MoveDown) = "Move Down"
      sStrings(NetToolStripCustomizeStrings.MoveUp) = "Move Up"
      sStrings(NetToolStripCustomizeStrings.Add) = "Add"
      sStrings(NetToolStripCustomizeStrings.Remove) = "Remove"
      sStrings(NetToolStripCustomizeStrings.Apply) = "Apply"
      sStrings(NetToolStripCustomizeStrings.DialogTitle) = "Customize ToolStrip"
      sStrings(NetToolStripCustomizeStrings.Cancel) = "Cancel"
      sStrings(NetToolStripCustomizeStrings.Reset) = "Reset"
      sStrings(NetToolStripCustomizeStrings.Separator) = "separator"
      sStrings(NetToolStripCustomizeStrings.WarningMessage) = _
         "Save/Restore settings are disabled when running in VisualStudio designer! To change this value" & _
         ", set Autosaverestore to True."
   End Sub

   Private components As System.ComponentModel.IContainer
   ''' <summary>
   ''' Raised only when the dialog was actually shown; it is not raised when ShowDialog returns
   ''' early because there is no ToolStrip or a ShowDialogBefore handler cancelled.
   ''' </summary>
   <DescriptionAttribute("This event will be raised after ToolStrip customization dialog was be displayed")> _
   Public Event ShowDialogAfter As ShowDialogAfterEventHandler
   <DescriptionAttribute("This event will be raised before ToolStrip customization dialog will be displayed.")> _
   Public Event ShowDialogBefore As ShowDialogBeforeEventHandler

   ''' <summary>
   ''' The result passed is the dialog's result: OK after Apply, Ignore after Reset, or anything
   ''' else the dialog returns.
   ''' </summary>
   Public Delegate Sub ShowDialogAfterEventHandler(ByVal DialogResult As DialogResult)
   ''' <summary>
   ''' Cancel is passed by reference so that a handler setting it to True stops ShowDialog before
   ''' the dialog is created.
   ''' </summary>
   Public Delegate Sub ShowDialogBeforeEventHandler(ByRef Cancel As Boolean)

   <System.Diagnostics.DebuggerNonUserCode()> _
   Public Sub New(ByVal container As System.ComponentModel.IContainer)
      ' Runs the parameterless constructor first, so the components container exists before this
      ' instance is added to the host container.
      MyClass.New()
      If Not container Is Nothing Then
         container.Add(Me)
      End If
   End Sub

   <System.Diagnostics.DebuggerNonUserCode()> _
   Public Sub New()
      MyBase.New()
      InitializeComponent()
   End Sub

   ''' <summary>
   ''' When True, assigning the ToolStrip applies the stored layout, and both Apply and Reset in the
   ''' dialog write the new layout to storage.
   ''' </summary>
   Private m_bAutoSaveRestore As Boolean = True
   ''' <summary>
   ''' Layout string, for example ";Open;separator;Save": every entry is preceded by ";", so the
   ''' string starts with one, and RestoreSettings strips it.
   ''' </summary>
   Private m_sCurrentSetting As String = ""
   ''' <summary>
   ''' Snapshot of the strip's items, separators included, taken when the strip is assigned; Reset
   ''' rebuilds the strip in this order, and an empty list hides the Reset button.
   ''' </summary>
   Private m_defaultItems As List(Of ToolStripItem) = New List(Of ToolStripItem)
   ''' <summary>
   ''' WithEvents lets m_ToolStripDbClicked handle double-clicks on whichever strip is currently
   ''' assigned.
   ''' </summary>
   Private WithEvents m_ToolStrip As System.Windows.Forms.ToolStrip
   Private m_bUseToolStripItemsAsDefaultItems As Boolean = True

   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      ' Runs before the Try, so the default list and the strip reference are released even when
      ' disposing is False.
      CleanResources()
      Try
         If disposing Then
            If Not (components Is Nothing) Then
               components.Dispose()
            End If
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
   End Sub

#Region "Component Designer generated code"

   'Required by the Component Designer
   'it can be modified using the Component Designer.
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
   End Sub

#End Region

   Private Sub m_ToolStripDbClicked( _
      ByVal sender As Object, _
      ByVal e As System.Windows.Forms.MouseEventArgs _
      ) Handles m_ToolStrip.MouseDoubleClick
      ' GetItemAt returns an item when the double-click landed on a button, so only a double-click
      ' on empty strip area opens the dialog.
      If Not Me.m_ToolStrip.GetItemAt(e.Location) Is Nothing Then
         Exit Sub
      End If
      Me.ShowDialog()
   End Sub

   ' return a list with the items in the toolstrip (except separators)
   Private Function CollectToolStripItems() As List(Of ToolStripItem)
      ' Builds a separate list so the caller can look items up by name while the strip's own
      ' collection is being removed from and appended to.
      Dim aItems As New List(Of ToolStripItem)
      For Each item As ToolStripItem In Me.m_ToolStrip.Items
         If TypeOf (item) Is ToolStripSeparator Then
            Continue For
         End If
         aItems.Add(item)
      Next
      Return aItems
   End Function

   Private Sub InitDefaultItems()
      ' Clearing comes first, so in design mode, with no strip, or with the option off, the
      ' default list ends up empty and ShowDialog hides the Reset button.
      Me.m_defaultItems.Clear()
      If Me.DesignMode Then
         Exit Sub
      End If
      If Not Me.m_ToolStrip Is Nothing Then
         If Not Me.m_bUseToolStripItemsAsDefaultItems Then
            Exit Sub
         End If
         For Each item As ToolStripItem In Me.m_ToolStrip.Items
            ' Contains compares references, so the same item object is never recorded twice.
            If Me.m_defaultItems.Contains(item) Then
               Continue For
            End If
            Me.m_defaultItems.Add(item)
         Next
      End If
   End Sub

   Private Sub CleanResources()
      If Not Me.m_defaultItems Is Nothing Then
         Me.m_defaultItems.Clear()
         Me.m_defaultItems = Nothing
      End If
      If Me.m_ToolStrip Is Nothing Then
         Exit Sub
      End If
      Me.m_ToolStrip = Nothing
   End Sub

   ' restore previous saved user settings of toolstrip layout
   <Description("Restore previous saved user settings of ToolStrip layout.")> _
   Public Sub RestoreSettings()
      ' Uses the layout read by the ToolStrip setter or written by the last Apply or Reset in the
      ' dialog.
      RestoreSettings(Me.m_sCurrentSetting)
   End Sub

   ' allow to restore custom previous saved user settings of toolstrip layout
   <Description("Restore custom previous saved user settings of ToolStrip layout.")> _
   Public Sub RestoreSettings(ByVal sUserSettings As String)
      If Me.DesignMode Then
         Exit Sub
      End If
      If Me.m_ToolStrip Is Nothing Then
         Exit Sub
      End If
      ' An empty string leaves the strip exactly as designed, which is how a Reset, which stores
      ' "", takes effect on the next load.
      If sUserSettings.Length = 0 Then
         Exit Sub
      End If
      If sUserSettings.StartsWith(";") Then
         ' Only one leading semicolon is removed; any empty entries that Split produces are
         ' skipped by the length check below.
         sUserSettings = sUserSettings.Substring(1)
      End If
      ' Example: ";Open;separator;Save" becomes the entries Open, separator and Save, so the strip
      ' ends with Open, a new separator and Save, all visible.
      Dim aUserSettings As String() = Split(sUserSettings, ";")
      Dim sItem As String
      Dim item As ToolStripItem
      Dim nextItem As ToolStripItem
      ' Layout is suspended so the many Remove and Add calls lay out the strip only once, when
      ' ResumeLayout runs.
      Me.m_ToolStrip.SuspendLayout()
      ' hide all items
      Dim toolStripItems As New List(Of ToolStripItem)
      ' Non-separator items captured before any change; names in the settings are matched only
      ' against these, so a name that is not on the strip is ignored.
      For Each item In m_ToolStrip.Items
         If TypeOf (item) Is ToolStripSeparator Then
            Continue For
         End If
         toolStripItems.Add(item)
      Next
      Dim otherItems As New List(Of ToolStripItem)
      ' Avoid modifying collection while enumerating on the collection
      For Each item In m_ToolStrip.Items
         otherItems.Add(item)
      Next
      ' Separators are removed outright because the settings recreate them; other items are only
      ' hidden, so items not named in the settings stay on the strip but invisible.
      For Each item In otherItems
         If TypeOf item Is ToolStripSeparator Then
            Me.ToolStrip.Items.Remove(item)
         Else
            item.Visible = False
         End If
      Next
      ' restore visibility and order
      For Each sItem In aUserSettings
         If sItem.Length > 0 Then
            ' Compared with the fixed English token, not the localised text, so stored layouts
            ' stay valid after Localize.
            If sItem = "separator" Then
               Dim newToolStripSeparator As New ToolStripSeparator()
               ' Each recreated separator gets a randomly numbered name.
               newToolStripSeparator.Name = "separator" & (New Random).Next.ToString()
               Me.m_ToolStrip.Items.Add(newToolStripSeparator)
            Else
               For Each nextItem In toolStripItems
                  If sItem = nextItem.Name Then
                     ' Removing the item and adding it again moves it to the end of the strip, so
                     ' the order of the settings entries becomes the visible order after the
                     ' hidden items.
                     item = Me.m_ToolStrip.Items.Item(nextItem.Name)
                     item.Visible = True
                     Me.m_ToolStrip.Items.RemoveByKey(nextItem.Name)
                     Me.m_ToolStrip.Items.Add(item)
                  End If
               Next
            End If
         End If
      Next
      Me.m_ToolStrip.ResumeLayout()
   End Sub

   ' save user settings of toolstrip layout
   <Description("Save current user settings of ToolStrip layout.")> _
   Public Sub SaveSettings()
      If Me.DesignMode Then
         Exit Sub
      End If
      If Me.m_ToolStrip Is Nothing Then
         Exit Sub
      End If
      ' An unnamed strip has no storage key, so nothing is saved, matching the setter, which reads
      ' nothing for an unnamed strip.
      If Me.m_ToolStrip.Name.Length = 0 Then
         Exit Sub
      End If
      ' Stores the layout with Visual Basic's SaveSetting under fixed application and section
      ' names, keyed by the strip's Name, so two strips with the same name share one stored
      ' layout.
      SaveSetting("ExampleVendor", "ExampleApp", Me.m_ToolStrip.Name, Me.m_sCurrentSetting)
   End Sub

   <Description("Display ToolStrip Customization dialog.")> _
   Public Function ShowDialog() As DialogResult
      ' Cancel is also what the caller gets when there is no strip or a handler vetoes the dialog.
      Dim res As DialogResult = System.Windows.Forms.DialogResult.Cancel
      License.Validate()
      If Me.m_ToolStrip Is Nothing Then
         Return res
      End If
      ' propose the dialog to user
      Dim cancel As Boolean = False
      ' Handlers get the local flag by reference and can set it to True to veto the dialog.
      RaiseEvent ShowDialogBefore(cancel)
      If cancel Then
         Return res
      End If
      Using dlg As New About.ButtonListDialog
         With dlg
            .AvailableButtonsLabel.Text = sStrings(NetToolStripCustomizeStrings.AvailableItems)
            .DisplayedButtonsLabel.Text = sStrings(NetToolStripCustomizeStrings.CurrentItems)
            .ApplyButton.Text = sStrings(NetToolStripCustomizeStrings.Apply)
            .CancelDialogButton.Text = sStrings(NetToolStripCustomizeStrings.Cancel)
            .ResetButton.Text = sStrings(NetToolStripCustomizeStrings.Reset)
            .MoveUpButton.Text = sStrings(NetToolStripCustomizeStrings.MoveUp)
            .MoveDownButton.Text = sStrings(NetToolStripCustomizeStrings.MoveDown)
            .AddButton.Text = sStrings(NetToolStripCustomizeStrings.Add)
            .RemoveButton.Text = sStrings(NetToolStripCustomizeStrings.Remove)
            .Text = sStrings(NetToolStripCustomizeStrings.DialogTitle)
            ' The localised separator text is handed to the dialog, and the first available row is
            ' relabelled with it.
            ._newItemText = sStrings(NetToolStripCustomizeStrings.Separator)
            .AvailableListView.Items(0).Text = sStrings(NetToolStripCustomizeStrings.Separator)
            ._resetConfirmText = sStrings(NetToolStripCustomizeStrings.WarningMessage)

            ' fill the listviews with all toolstrip items
            For Each item As ToolStripItem In Me.m_ToolStrip.Items
               ' Items that are visible, or that have moved to the overflow menu, count as
               ' displayed; hidden items go to the available list, and hidden separators are left
               ' out.
               If item.Visible Or item.IsOnOverflow Then
                  If TypeOf (item) Is ToolStripSeparator Then
                     Dim lvItem As New ListViewItem
                     lvItem.Text = sStrings(NetToolStripCustomizeStrings.Separator)
                     ' Every separator row gets this same fixed name, and the OK branch tests for
                     ' it to tell separator rows from item rows.
                     lvItem.Name = "gfffgfggfgfh"
                     lvItem.ImageKey = "gfffgfggfgfh"
                     dlg.DisplayedListView.Items.Add(lvItem)
                     Continue For
                  End If
                  Dim lvDisplayedItem As New ListViewItem
                  ' Display text fallback order: Text without "&", then ToolTipText, then Tag if it
                  ' holds a string, then Name.
                  If item.Text <> "" Then
                     'Bug in item.Text returns "&" if ShortcutKey is Alt+...
                     lvDisplayedItem.Text = item.Text.Replace("&", "")
                  Else
                     ' Used when the item's text is empty, which is common for image-only buttons.
                     If item.ToolTipText <> "" Then
                        lvDisplayedItem.Text = item.ToolTipText
                     Else
                        If TypeOf item.Tag Is String Then
                           If CStr(item.Tag) <> "" Then
                              lvDisplayedItem.Text = CStr(item.Tag)
                           Else
                              lvDisplayedItem.Text = item.Name
                           End If
                        Else
                           lvDisplayedItem.Text = item.Name
                        End If
                     End If
                  End If
                  ' Row names must equal the ToolStripItem names, because OK matches rows back to
                  ' items by name.
                  lvDisplayedItem.Name = item.Name
                  If Not item.Image Is Nothing Then
                     ' Images are keyed by item name so that the row's ImageKey finds its icon.
                     dlg.IconImages.Images.Add(item.Name, item.Image)
                     lvDisplayedItem.ImageKey = item.Name
                  End If
                  dlg.DisplayedListView.Items.Add(lvDisplayedItem)
               Else
                  ' Hidden items use their text with "&" removed and no fallback, so a hidden
                  ' image-only button shows an empty label.
                  If Not TypeOf (item) Is ToolStripSeparator Then
                     Dim lvItem As New ListViewItem
                     'Bug in item.Text returns "&" if ShortcutKey is Alt+...
                     lvItem.Text = item.Text.Replace("&", "")
                     lvItem.Name = item.Name
                     If Not item.Image Is Nothing Then
                        dlg.IconImages.Images.Add(item.Name, item.Image)
                        lvItem.ImageKey = item.Name
                     End If
                     dlg.AvailableListView.Items.Add(lvItem)
                  End If
               End If
            Next

            ' Reset is offered only when defaults were captured, see InitDefaultItems.
            dlg.ResetButton.Visible = Me.m_defaultItems.Count > 0
            res = .ShowDialog()
            Select Case res
               ' The dialog's Ignore result means the user pressed Reset.
               Case DialogResult.Ignore ' reset
                  ' reset all toolstrip items to original setting
                  Me.m_sCurrentSetting = ""
                  Me.m_ToolStrip.SuspendLayout()
                  ' hide all items
                  Dim toolStripItems As New List(Of ToolStripItem)
                  For Each item As ToolStripItem In Me.m_ToolStrip.Items
                     toolStripItems.Add(item)
                  Next
                  For Each item As ToolStripItem In toolStripItems
                     ' Copying the items to toolStripItems above lets separators be removed
                     ' without changing the collection being enumerated.
                     If TypeOf item Is ToolStripSeparator Then
                        Me.m_ToolStrip.Items.Remove(item)
                     Else
                        item.Visible = False
                     End If
                  Next
                  ' Non-separator items still on the strip; each default is matched to one of them
                  ' by name.
                  Dim ts As List(Of ToolStripItem) = CollectToolStripItems()
                  For Each item As ToolStripItem In Me.m_defaultItems
                     ' Separators in the default snapshot were removed a few lines up, so a new
                     ' one is created in their place.
                     If TypeOf item Is ToolStripSeparator Then
                        Dim newToolStripSeparator As New ToolStripSeparator()
                        newToolStripSeparator.Name = "separator" & (New Random).Next.ToString()
                        Me.m_ToolStrip.Items.Add(newToolStripSeparator)
                        Continue For
                     End If
                     For Each item2 As ToolStripItem In ts
                        If item.Name = item2.Name Then
                           Dim newItem = Me.m_ToolStrip.Items.Item(item2.Name)
                           newItem.Visible = True
                           Me.m_ToolStrip.Items.RemoveByKey(item2.Name)
                           ' Appending in default order rebuilds the original layout after the
                           ' hidden items.
                           Me.m_ToolStrip.Items.Add(newItem)
                        End If
                     Next
                  Next
                  ts.Clear()
                  ts = Nothing
                  Me.m_ToolStrip.ResumeLayout()
                  If Me.m_bAutoSaveRestore Then
                     ' Saves the empty layout, clearing any stored customisation for this strip
                     ' name.
                     SaveSettings()
                  End If
               Case System.Windows.Forms.DialogResult.OK
                  ' change current user settings
                  Me.m_sCurrentSetting = ""
                  Me.m_ToolStrip.SuspendLayout()
                  ' hide all existing items
                  Dim toolStripItems As New List(Of ToolStripItem)
                  For Each item As ToolStripItem In Me.m_ToolStrip.Items
                     toolStripItems.Add(item)
                  Next
                  For Each item As ToolStripItem In toolStripItems
                     If TypeOf item Is ToolStripSeparator Then
                        Me.m_ToolStrip.Items.Remove(item)
                     Else
                        item.Visible = False
                     End If
                  Next
                  Dim ts As List(Of ToolStripItem) = CollectToolStripItems()
                  ' Example: rows Open, separator, Save produce the setting
                  ' ";Open;separator;Save", the form RestoreSettings reads.
                  For Each lvItem As ListViewItem In dlg.DisplayedListView.Items
                     If lvItem.Name = "gfffgfggfgfh" Then
                        Dim newToolStripSeparator As New ToolStripSeparator()
                        newToolStripSeparator.Name = "separator" & (New Random).Next.ToString()
                        Me.m_ToolStrip.Items.Add(newToolStripSeparator)
                        Me.m_sCurrentSetting &= ";separator"
                        Continue For
                     End If
                     For Each item As ToolStripItem In ts
                        If lvItem.Name = item.Name Then
                           Dim newItem = Me.m_ToolStrip.Items.Item(item.Name)
                           newItem.Visible = True
                           Me.m_ToolStrip.Items.RemoveByKey(item.Name)
                           Me.m_ToolStrip.Items.Add(newItem)
                           ' Rows whose name matches no strip item add nothing to the strip or the
                           ' setting.
                           Me.m_sCurrentSetting = Me.m_sCurrentSetting & ";" & item.Name
                        End If
                     Next
                  Next
                  ts.Clear()
                  ts = Nothing
                  Me.m_ToolStrip.ResumeLayout()
                  If Me.m_bAutoSaveRestore Then
                     SaveSettings()
                  End If
            End Select
         End With
      End Using
      RaiseEvent ShowDialogAfter(res)
      Return res
   End Function

   ' autosaverestore property
   <Category("NetToolStripCustomize"), _
   DefaultValue(True), _
   Description("Gets/Sets if component must automatically Save and Restore ToolStrip user settings.")> _
   Public Property AutoSaveRestore() As Boolean
      Get
         Return Me.m_bAutoSaveRestore
      End Get
      Set(ByVal value As Boolean)
         Me.m_bAutoSaveRestore = value
      End Set
   End Property

   ' current settings (readonly)
   <Category("NetToolStripCustomize"), _
   Browsable(False), _
   Description("Gets current user settings string for custom saving or restoring of ToolStrip layout.")> _
   Public ReadOnly Property CurrentSettings() As String
      Get
         Return Me.m_sCurrentSetting
      End Get
   End Property

   ' default setting (readonly)
   <Category("NetToolStripCustomize"), _
   Browsable(False), _
   Description("Gets/Sets the list of ToolStrip items used as default items (see remarks) when user click Reset button on customization dialog.")> _
   Public ReadOnly Property DefaultItems() As List(Of ToolStripItem)
      Get
         ' Returns the live list, not a copy, so callers can add items to change what Reset
         ' rebuilds.
         Return Me.m_defaultItems
      End Get
   End Property

   ' the toolstrip control for which Customization must be done
   <Category("NetToolStripCustomize"), _
   DefaultValue(CStr(Nothing)), _
   Description("Gets/Sets the ToolStrip control for which customization must be done.")> _
   Public Property ToolStrip() As System.Windows.Forms.ToolStrip
      Get
         Return Me.m_ToolStrip
      End Get
      Set(ByVal value As System.Windows.Forms.ToolStrip)
         ' Assigning the same strip again returns at once, so its defaults are not recaptured from
         ' a layout that may already be customised.
         If value Is Me.m_ToolStrip Then
            Exit Property
         End If
         Me.m_ToolStrip = value
         ' Runs before RestoreSettings, so the defaults record the strip's designed order, not the
         ' restored one.
         Me.InitDefaultItems()
         ' Stored layouts are read only at run time and only for named strips, otherwise the
         ' layout starts empty.
         If Not Me.DesignMode AndAlso Not Me.m_ToolStrip Is Nothing AndAlso Me.m_ToolStrip.Name.Length > 0 Then
            ' get user setting if exists
            Me.m_sCurrentSetting = GetSetting("ExampleVendor", "ExampleApp", Me.m_ToolStrip.Name, "")
         Else
            Me.m_sCurrentSetting = ""
         End If
         If Me.m_bAutoSaveRestore Then
            ' Applies the layout just read; an empty layout leaves the strip unchanged.
            RestoreSettings()
         End If
      End Set
   End Property

   <Category("NetToolStripCustomize"), _
   DefaultValue(True), _
   Description("Gets/Sets if current ToolStrip control items must be used as default items (see remarks) when user click Reset button on Customization Dialog.")> _
   Public Property UseToolStripItemsAsDefault() As Boolean
      Get
         Return Me.m_bUseToolStripItemsAsDefaultItems
      End Get
      Set(ByVal value As Boolean)
         If Me.m_bUseToolStripItemsAsDefaultItems = value Then
            Exit Property
         End If
         Me.m_bUseToolStripItemsAsDefaultItems = value
         ' Turning the option off empties the defaults and hides Reset; turning it on recaptures
         ' the strip's items in their current, possibly customised, order.
         Me.InitDefaultItems()
      End Set
   End Property

End Class

End Namespace
