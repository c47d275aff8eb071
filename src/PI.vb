' Drives an OPOS line display (customer pole display) through Microsoft.PointOfService, packaged
' as a host plugin that also supplies settings and about information. InitCD finds the line
' display devices and asks the user to pick one if no name is stored. It saves that choice through
' the SettingsAction event, then opens, claims and enables the device and keeps the transaction
' and binding source for later formatting. After that, DisplayPOSEvent routes each message type to
' a display method, and each one writes through DisplayLine or DisplayLineJustified onto rows 1
' and 2. Settings are loaded lazily from the host with a Get action and written back with Set, so
' the host must handle SettingsAction before oSettings is first read.
Imports IBSPI
Imports NORVORA
Imports NORVORA.AssemblyExtensions
Imports NORVORA.J2Dialogue.modDialogues
Imports NORVORA.J2Errors
Imports NORVORA.J2Logs.modLog
Imports NORVORA.StringExtensions
Imports NORVORA.Utility
Imports J2BasePI
Imports J2BasePI.App_Library
Imports Microsoft.PointOfService
Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' One object serves all four host interfaces: the host calls InitCD once to open the display and
''' then DisplayPOSEvent for each sale event.
''' </summary>
Public Class PI
    Implements iJ2BasePI
    Implements IIBSPI
    Implements iJ2BaseSettingsPI
    Implements iCustomerDisplay


#Region "Global Declerations"

    ''' <summary>
    ''' Stays Nothing until InitCD finds and opens a matching device; every display method tests it,
    ''' so calls made without a device produce no output.
    ''' </summary>
    Private WithEvents oCD As LineDisplay
    Private WithEvents sblTranLines As NORVORA.mySortableBindingList(Of IBS_DAL.Item)
    ''' <summary>
    ''' Supplies the decimal-accuracy formatters DisplayItem uses for quantity, unit price and line
    ''' total; DisplayItem shows nothing until InitCD has set it.
    ''' </summary>
    Private WithEvents oTransaction As IBS_DAL.Transaction2
    ''' <summary>
    ''' DisplayItem reads Current from this when it is given no item.
    ''' </summary>
    Private WithEvents oDataBindingSource As BindingSource

#End Region

    ''' <summary>
    ''' The transaction and binding source are kept only if a device opens; if no device name is
    ''' stored or the name does not match, those references stay unset.
    ''' </summary>
    Public Sub InitCD(ByRef oTransaction As IBS_DAL.Transaction2, ByRef oDBS As BindingSource) Implements iCustomerDisplay.InitCD

        Try

            Dim oDevices = New PosExplorer
            ' Limiting the search to OPOS service objects gives one list, used both to fill the
            ' picker and to match the stored name.
            Dim lstDevices = oDevices.GetDevices("LineDisplay", DeviceCompatibilities.OposAndCompatibilityLevel1).Cast(Of DeviceInfo).ToList

            ' Reading oSettings may raise SettingsAction and throw if the host returns no value;
            ' that exception lands in the Catch below.
            If StringExtensions.IsNullOrEmpty(Me.oSettings.DeviceName) Then
                'have the user select a device from the drop down
                Using oForm = New NORVORA.myAutoForm
                    oForm.Text = "Select the Customer Display to use"
                    Dim cmbDevice As NORVORA.myComboBox = New NORVORA.myComboBox With {.Name = "cmbDevice"}
                    cmbDevice.Width = 400

                    ' The picker lists ServiceObjectName, the same field matched further down, so
                    ' a chosen name always finds its device on the next lookup.
                    cmbDevice.DataSource = lstDevices.Select(Function(f) f.ServiceObjectName).ToList
                    oForm.AddControl("Select Device:", cmbDevice)

                    Dim res As DialogResult = DialogResult.None
                    ' Passing the desktop as owner keeps the dialog modal to the main window when
                    ' one exists.
                    If IBS.Main.oApp.AppDesktop IsNot Nothing Then
                        res = oForm.ShowDialog(IBS.Main.oApp.AppDesktop)
                    Else
                        res = oForm.ShowDialog()
                    End If

                    ' Only OK stores a name; any other result leaves DeviceName empty, so the
                    ' device is not opened and the prompt appears again on the next InitCD call.
                    Select Case res
                        Case DialogResult.OK
                            Me.oSettings.DeviceName = cmbDevice.SelectedItem
                            ' The whole settings object is written as XML under the General name,
                            ' the same key GetSettings reads, so the choice survives a restart.
                            Dim e As New PluginSettingsEventArgs With {.SettingAction = PluginSettingsEventArgs.enumSettingAction.Set, .Plugin = Me, .SettingName = App_Library.SettingNames.General}
                            e.SettingValue = Me.oSettings.SerializeToXML
                            RaiseSettingAction(e)
                    End Select
                End Using
            End If

            If Not StringExtensions.IsNullOrEmpty(Me.oSettings.DeviceName) Then
                ' Matching ignores case; if two devices share the name, the first one listed is
                ' used.
                Dim oDevCD = lstDevices.Where(Function(f) f.ServiceObjectName.Equals(Me.oSettings.DeviceName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
                If oDevCD Is Nothing Then
                    ErrorMsg(String.Format("Invalid Customer Display Service Object Name: '{0}'.", Me.oSettings.DeviceName))
                Else
                    ' OPOS needs this order: Open, then Claim for exclusive use (waiting up to
                    ' 1000 ms), then DeviceEnabled before any text output. If Claim or enabling
                    ' throws, oCD is already assigned but not enabled, so later DisplayLine and
                    ' ClearAll calls skip output because they test DeviceEnabled.
                    oCD = oDevices.CreateInstance(oDevCD)

                    oCD.Open()
                    oCD.FreezeEvents = True

                    oCD.Claim(1000)
                    oCD.DeviceEnabled = True
                    oCD.ClearText()
                    oCD.CursorType = DisplayCursors.None

                    DisplayCopyright()

                    ' The references are taken only after the device is ready, so DisplayItem
                    ' stays silent whenever no display was opened.
                    sblTranLines = oTransaction.TransactionLines
                    Me.oTransaction = oTransaction
                    Me.oDataBindingSource = oDBS
                End If

            End If
        Catch ex As Exception
            ' Every handler in this class follows this pattern: log, show a general message, show
            ' the detail only in debug mode or to dealer users, and break into the debugger in
            ' debug mode.
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "opening the Customer Display!")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try

        ' Exceptions above are logged and reported, then this call still runs. It does nothing
        ' while oCD is Nothing.
        DisplayCopyright()
    End Sub

#Region "Display Events"

    ''' <summary>
    ''' obj must match the message type: an Item for Item, a frmTendered for TenderAmount and an
    ''' iCDWeightDisplay for Weight. An object of another type fails its conversion, and the general
    ''' handler below reports it.
    ''' </summary>
    Public Sub DisplayPOSEvent(ByVal enuCDMessageType As enumCDMessageType, ByVal obj As Object) Implements iCustomerDisplay.DisplayPOSEvent

        Try

            Select Case enuCDMessageType

                Case enumCDMessageType.Item
                    ' A Nothing obj is allowed here: DisplayItem then falls back to the binding
                    ' source's current row.
                    Dim oItem As IBS_DAL.Item = obj
                    DisplayItem(oItem)

                Case enumCDMessageType.TenderAmount
                    Dim frmTendered As IBS.frmTendered = obj
                    Me.DisplayTenderedValues(frmTendered)

                Case enumCDMessageType.ThankYou
                    Me.DisplayThankyou()

                Case enumCDMessageType.Copyright
                    Me.DisplayCopyright()
                    Me.CloseCD()

                Case enumCDMessageType.Weight
                    DisplayWeight(obj)

                Case Else
                    ' Raised as myAppException so the handler below only shows the message,
                    ' without logging it.
                    Throw New myAppException(String.Format("Message Type '{0}' is unhandled!", enuCDMessageType.GetDescription))

            End Select

        Catch ex As myAppException
            ErrorMsg(ex.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "Displaying a POS Message on the Customer Display!")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try

    End Sub

#End Region

#Region "Display Methods"

    ''' <summary>
    ''' Only an enabled device is cleared, so calling this before InitCD or after a failed claim
    ''' does nothing.
    ''' </summary>
    Private Sub ClearAll()
        Try
            If oCD IsNot Nothing AndAlso oCD.DeviceEnabled Then oCD.ClearText()
        Catch ex As myAppException
            ErrorMsg(ex.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "clearing all lines in customer display!")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Row is 1-based; rows above the device's Rows count are skipped without output. Text is cut
    ''' to the column width and then aligned. With 20 columns, "Thank You" (9 characters) centred
    ''' gets Space(5.5), which is rounded to 6 leading spaces, and Right alignment gives 11.
    ''' </summary>
    Private Sub DisplayLine(ByVal Text As String, ByVal Row As Integer, ByVal Alignment As HorizontalAlignment)
        Try
            If oCD IsNot Nothing AndAlso oCD.Rows >= Row AndAlso oCD.DeviceEnabled Then
                ' Padding and then taking Columns characters cuts off overlong text; Trim then
                ' strips the padding so the alignment arithmetic sees the real length.
                Text = StringExtensions.Left(Text.PadRight(oCD.Columns), oCD.Columns).Trim
                Select Case Alignment
                    Case HorizontalAlignment.Center : Text = Space((oCD.Columns - Text.Length) / 2) & Text
                    Case HorizontalAlignment.Right : Text = Space(oCD.Columns - Text.Length) & Text
                    Case HorizontalAlignment.Left
                End Select

                ' DisplayTextAt uses a zero-based row; padding to full width overwrites the rest
                ' of the row, so no earlier text is left showing.
                oCD.DisplayTextAt(Row - 1, 0, Text.PadRight(oCD.Columns), DisplayTextMode.Normal)
            End If
        Catch ex As myAppException
            ErrorMsg(ex.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "Displaying a line in the Customer Display!")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Splits on '~', trims each part and spreads the unused columns over the gaps, with the first
    ''' gaps getting one extra space. With 20 columns, "2~@~1.50~=~3.00" has parts totalling 11
    ''' characters, leaving 9 spaces over 4 gaps: 2 each plus 1 extra, giving "2   @  1.50  =
    ''' 3.00".
    ''' </summary>
    Private Sub DisplayLineJustified(ByVal Text As String, ByVal Row As Integer)
        Try
            If oCD IsNot Nothing AndAlso oCD.Rows >= Row AndAlso oCD.DeviceEnabled Then
                Dim lstParts = Text.Split("~"c).Select(Function(f) f.Trim)
                Dim lenTotal = lstParts.Sum(Function(f) f.Length)

                ' When the parts are wider than the display, no spaces are added and the joined
                ' text is cut at the column limit at the final write.
                Dim lenSpace As Integer = Math.Max(oCD.Columns - lenTotal, 0)
                Dim spaceBetween As Integer = 0

                ' A single part has no gaps, so it ends up left-aligned and the padding at the
                ' write fills the rest of the row.
                If lstParts.Count > 1 Then
                    spaceBetween = Math.Floor(lenSpace / (lstParts.Count - 1))
                End If
                Dim extraSpaces As Integer = lenSpace - spaceBetween * (lstParts.Count - 1)

                Text = ""

                For Each s In lstParts
                    Dim addExtra As Boolean = False

                    ' The first part never gets a leading gap; each later part takes one leftover
                    ' space until extraSpaces reaches zero.
                    If Not StringExtensions.IsNullOrEmpty(Text) AndAlso extraSpaces > 0 Then
                        'We still have extra spaces to add
                        addExtra = True
                        extraSpaces -= 1
                    End If

                    Text &= If(StringExtensions.IsNullOrEmpty(Text), "", Space(spaceBetween) & If(addExtra, " ", "")) & s
                Next


                oCD.DisplayTextAt(Row - 1, 0, StringExtensions.Left(Text.PadRight(oCD.Columns), oCD.Columns), DisplayTextMode.Normal)

            End If
        Catch ex As myAppException
            ErrorMsg(ex.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "Displaying a line in the Customer Display!")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Row 1 shows the description; row 2 shows "qty @ unit price = total", each number formatted
    ''' by the transaction's own decimal-accuracy setting for that kind of value.
    ''' </summary>
    Private Sub DisplayItem(Optional ByVal oItem As IBS_DAL.Item = Nothing)
        Try
            If oItem Is Nothing AndAlso Me.oDataBindingSource IsNot Nothing AndAlso Me.oDataBindingSource.Current IsNot Nothing Then
                oItem = Me.oDataBindingSource.Current
            End If
            If oItem IsNot Nothing AndAlso Me.oTransaction IsNot Nothing Then
                DisplayLine(oItem.Description, 1, HorizontalAlignment.Left)
                DisplayLineJustified(String.Format("{0}~@~{1}~=~{2}", oTransaction.DAQty.NumRoundString(oItem.Qty, DecimalAccuracy.enumDAType.Value), oTransaction.DAUnitPrice.NumRoundString(oItem.PriceTI, DecimalAccuracy.enumDAType.Value), oTransaction.DALineTotals.NumRoundString(oItem.TotValueTI, DecimalAccuracy.enumDAType.Value)), 2)
            End If
        Catch ex As myAppException
            ErrorMsg(ex.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "displaying the Current Item in the Customer display.")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlike DisplayItem, the values are formatted by String.Format's default conversion, with no
    ''' decimal-accuracy rounding. A Nothing argument fails here and is reported by the general
    ''' handler.
    ''' </summary>
    Private Sub DisplayWeight(ByVal oICDWeightDisplay As iCDWeightDisplay)
        Try
            DisplayLine(oICDWeightDisplay.ItemDesc, 1, HorizontalAlignment.Left)
            DisplayLineJustified(String.Format("{0}~@~{1}~=~{2}", oICDWeightDisplay.Weight, oICDWeightDisplay.UnitPrice, oICDWeightDisplay.TotValue), 2)
        Catch ex As myAppException
            ErrorMsg(ex.Message)
        Catch ex As Exception
            LogError(ex)
            ErrorMsg(String.Format("Application {0} captured an exception while", IBS.Main.oApp.AppName) & Environment.NewLine & "displaying the weight in the Customer Display.")
            If DebugMode() OrElse IBS.Main.oApp.UserInfo.IsDealer Then
                ErrorMsg(ex.Message)
                If DebugMode() Then Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Polls every 100 ms for as long as the device reports Busy, so pending output can finish
    ''' before Close; any exception from closing is discarded.
    ''' </summary>
    Private Sub CloseCD()
        Try
            If oCD IsNot Nothing Then
                While oCD.State = ControlState.Busy
                    System.Threading.Thread.Sleep(100)
                End While
                oCD.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the display first so no item text is left, then writes two fixed centred lines.
    ''' </summary>
    Private Sub DisplayCopyright()
        If oCD IsNot Nothing Then
            ClearAll()
            DisplayLine("(c)  NORVORA Software", 1, HorizontalAlignment.Center)
            DisplayLine("Tel. +356 21000000", 2, HorizontalAlignment.Center)
        End If
    End Sub

    ''' <summary>
    ''' Same layout as DisplayCopyright: clear, then two centred lines.
    ''' </summary>
    Private Sub DisplayThankyou()
        If oCD IsNot Nothing Then
            ClearAll()
            DisplayLine("Thank You", 1, HorizontalAlignment.Center)
            DisplayLine("Please call again", 2, HorizontalAlignment.Center)
        End If
    End Sub

    ''' <summary>
    ''' Does not clear first; both rows are fully overwritten because DisplayLine pads to the full
    ''' width.
    ''' </summary>
    Private Sub DisplayTenderedValues(ByVal frmTendered As IBS.frmTendered)
        If oCD IsNot Nothing Then
            DisplayLine(String.Format("Total: {0}", frmTendered.oDecimalAccuracy.NumRoundString(frmTendered.Amount, DecimalAccuracy.enumDAType.Value)), 1, HorizontalAlignment.Right)
            Dim strChange As String = ""
            ' The sign of Change picks the wording. A negative value is shown as a positive amount
            ' after "Short by:", so a Change of -2.5 is formatted from 2.5.
            Select Case frmTendered.Change
                Case Is > 0 : strChange = String.Format("Change: {0}", frmTendered.oDecimalAccuracy.NumRoundString(frmTendered.Change, DecimalAccuracy.enumDAType.Value))
                Case Is = 0 : strChange = "Exact Tender"
                Case Is < 0 : strChange = String.Format("Short by: {0}", frmTendered.oDecimalAccuracy.NumRoundString(frmTendered.Change * -1, DecimalAccuracy.enumDAType.Value))
            End Select
            DisplayLine(strChange, 2, HorizontalAlignment.Right)
        End If
    End Sub

#End Region

#Region "Global Settings"
#Region "GUI Event Handlers"

    ''' <summary>
    ''' Raised with the settings copy as sender and Cancel preset to True, so edits are kept only if
    ''' a handler sets Cancel to False.
    ''' </summary>
    Public Event PropertyGridSettings As CancelEventHandler Implements iJ2BaseSettingsPI.PropertyGridSettings

    Public Event SettingsAction As PluginSettingsEventHandler Implements iJ2BaseSettingsPI.SettingsAction
    Public Property enuSettingsType As enumPluginSettingsType = enumPluginSettingsType.Single Implements iJ2BaseSettingsPI.enuSettingsType

    Public Property GetSuffixName As String = "" Implements iJ2BaseSettingsPI.GetSuffixName

    ''' <summary>
    ''' Every settings read or write goes through here, so a missing SettingsAction handler makes
    ''' GetSettings, SaveSettings, EditSettings and the device choice in InitCD throw.
    ''' </summary>
    Friend Sub RaiseSettingAction(ByRef e As PluginSettingsEventArgs)
        If SettingsActionEvent IsNot Nothing Then
            RaiseEvent SettingsAction(Me, e)
        Else
            Throw New Exception("Event 'SettingsAction' is not handled!")
        End If
    End Sub

    ''' <summary>
    ''' Fetches the stored XML, turns it into a separate copy for the property grid, and writes it
    ''' back only when the grid accepts. If the host returns no value, nothing is shown.
    ''' </summary>
    Public Sub EditSettings() Implements iJ2BaseSettingsPI.EditSettings
        Dim oEditedSettings As clsPluginSettings

        Dim eSettings As New PluginSettingsEventArgs With {.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get, .Plugin = Me, .SettingName = App_Library.SettingNames.General}
        RaiseSettingAction(eSettings)
        If eSettings.SettingValue IsNot Nothing Then
            oEditedSettings = clsPluginSettings.DeserializeFromXML(eSettings.SettingValue)

            Dim e As New CancelEventArgs With {.Cancel = True}
            RaiseEvent PropertyGridSettings(oEditedSettings, e)
            If Not e.Cancel Then
                eSettings.SettingValue = oEditedSettings.SerializeToXML
                eSettings.SettingAction = PluginSettingsEventArgs.enumSettingAction.Set
                RaiseSettingAction(eSettings)
                ' Dropping the cache makes the next oSettings read reload the saved values.
                _oSettings = Nothing
            End If
        End If
    End Sub

#End Region

#Region "Events"

#End Region

#Region "iIBSPI Imlementation Methods"
    Private ReadOnly Property Name As String Implements IIBSPI.Name
        Get
            Return "Customer Display OPOS"
        End Get
    End Property
#End Region

#Region "iJ2BasePI Implementation Events"

    'iJ2BasePI
    Private Sub PluginInitialized() Implements iJ2BasePI.PluginInitialized
        'gets raised when all other PlugIns are initialized - only in main app
        'use this event to handle any PlugIn intercommunications (e.g. get data, set references)
        'not needed if PlugIn is stand alone and does not have dependency on others

    End Sub

    ''' <summary>
    ''' Reading this or Enabled triggers the lazy settings load, and so needs a SettingsAction
    ''' handler.
    ''' </summary>
    Public ReadOnly Property SortOrder As Byte Implements iJ2BasePI.SortOrder
        Get
            Return Me.oSettings.SortOrder
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements iJ2BasePI.Enabled
        Get
            Return Me.oSettings.Enabled
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property AboutAuthor As String Implements iJ2BasePI.AboutAuthor
        Get
            Return "NORVORA Limited Development Team"
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property AboutCopyright As String Implements iJ2BasePI.AboutCopyright
        Get
            Return "© NORVORA Limited"
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property AboutDescription As String Implements iJ2BasePI.AboutDescription
        Get
            Return "NORVORA Software Customer Display OPOS"
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property AboutFullName As String Implements iJ2BasePI.AboutFullName
        Get
            Return "NORVORA Software Customer Display OPOS"
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property AboutDate As Date Implements iJ2BasePI.AboutDate
        Get
            ' Reports the assembly file's last write time, not a fixed date.
            Return Assembly.GetExecutingAssembly.LastWriteTime
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property AboutVersion As Version Implements iJ2BasePI.AboutVersion
        Get
            Return Assembly.GetExecutingAssembly.AssemblyVersion
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property DLLFile As String Implements iJ2BasePI.DLLFile
        Get
            Return New System.IO.FileInfo(Reflection.Assembly.GetExecutingAssembly.Location).FullName
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property ContextMenuStrip As ContextMenuStrip = Nothing Implements iJ2BasePI.ContextMenuStrip

    'iJ2BasePI
    Public ReadOnly Property ToolTipText As String Implements iJ2BasePI.ToolTipText
        Get
            Return AboutDescription
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property UID As Guid Implements iJ2BasePI.UID
        Get
            ' Parsed from a constant on each read, so every call returns the same value.
            Return Guid.Parse("7467da82-f08b-4cf0-a01f-ac64b7fad56c")
        End Get
    End Property

    'iJ2BasePI
    Public ReadOnly Property Logo As Image Implements iJ2BasePI.Logo
        Get
            Return My.Resources.J2_CD_OPOS
        End Get
    End Property

#End Region
#Region "Local Property"
    ''' <summary>
    ''' Loads on first access and caches the result until EditSettings clears it.
    ''' </summary>
    Friend ReadOnly Property oSettings As clsPluginSettings
        Get
            If _oSettings Is Nothing Then
                Me.GetSettings()
            End If
            Return _oSettings
        End Get
    End Property
#End Region

#Region "Local Private"

    Private _oSettings As clsPluginSettings

    ''' <summary>
    ''' Throws when the host returns no XML; InitCD catches this, but the SortOrder and Enabled
    ''' properties pass it on to their caller.
    ''' </summary>
    Private Sub GetSettings()
        If _oSettings Is Nothing Then
            Dim ePlugin As New PluginSettingsEventArgs With {.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get, .Plugin = Me, .SettingName = App_Library.SettingNames.General}
            Me.RaiseSettingAction(ePlugin)
            If ePlugin.SettingValue IsNot Nothing Then
                _oSettings = clsPluginSettings.DeserializeFromXML(ePlugin.SettingValue)
            Else
                Throw New Exception("Could not get Settigns for this Plugin!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing if settings were never loaded. A handler that leaves SettingValue as Nothing
    ''' after the Set causes the exception below.
    ''' </summary>
    Public Sub SaveSettings()
        If _oSettings IsNot Nothing Then
            Dim ePlugin As New PluginSettingsEventArgs With {.SettingAction = PluginSettingsEventArgs.enumSettingAction.Set, .Plugin = Me, .SettingName = App_Library.SettingNames.General}
            ePlugin.SettingValue = _oSettings.SerializeToXML()
            Me.RaiseSettingAction(ePlugin)
            If ePlugin.SettingValue Is Nothing Then Throw New Exception("Could not save Settigns for this Plugin!")
        End If
    End Sub

#End Region
#End Region
End Class
