Imports IBSPI
Imports J2_CD_OPOS_PI

''' <summary>
''' Drives the plug-in as a host does: answers its SettingsAction events from a stored XML value and
''' reads the simulated display back from standard output.
''' </summary>
Public Class PluginTests

    ''' <summary>
    ''' Standard output and standard error are redirected into these in the constructor, so the
    ''' simulated display's frames and the stub messages can be read back per test.
    ''' </summary>
    Private ReadOnly Out As New IO.StringWriter
    Private ReadOnly Err As New IO.StringWriter
    Private Plugin As PI
    ''' <summary>
    ''' Stands in for the host's store; while it is Nothing, the plug-in cannot get its settings, as
    ''' the last test relies on.
    ''' </summary>
    Private Stored As String
    ''' <summary>
    ''' Quantities round to no decimal places here, so a quantity of 2 is shown as "2".
    ''' </summary>
    Private ReadOnly Tran As New IBS_DAL.Transaction2 With {.DAQty = New NORVORA.DecimalAccuracy(0), .DAUnitPrice = New NORVORA.DecimalAccuracy(2), .DALineTotals = New NORVORA.DecimalAccuracy(2)}
    Private ReadOnly Source As New BindingSource(Tran.TransactionLines, Nothing)

    Public Sub New()
        Console.SetOut(Out)
        Console.SetError(Err)
        ' The application object is shared across tests, and one test sets IsDealer to true, so
        ' each test starts from False.
        IBS.Main.oApp.UserInfo.IsDealer = False
        Plugin = Host()
    End Sub

    ''' <summary>A new plug-in whose settings the host keeps in Stored.</summary>
    Private Function Host() As PI
        Dim oPlugin As New PI
        AddHandler oPlugin.SettingsAction, Sub(sender, e)
                                               ' The setting name is ignored: every Get returns
                                               ' Stored and every Set replaces it, so all names
                                               ' share one value.
                                               If e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.Get Then e.SettingValue = Stored Else Stored = e.SettingValue
                                           End Sub
        Return oPlugin
    End Function

    Private Sub Start(deviceName As String)
        Stored = New clsPluginSettings With {.DeviceName = deviceName}.SerializeToXML
        Plugin.InitCD(Tran, Source)
    End Sub

    ''' <summary>The rows the display shows now.</summary>
    Private Function Screen(Optional rows As Integer = 2) As String()
        ' Only rows of the display start with "|" (the border lines start with "+"), and the last
        ' rows lines are the latest frame, e.g. the final two lines for a 2x20 display.
        Dim lines = Out.ToString.Split({Environment.NewLine}, StringSplitOptions.None).Where(Function(f) f.StartsWith("|")).ToArray
        Return lines.Skip(lines.Length - rows).Select(Function(f) f.Trim("|"c)).ToArray
    End Function

    Private Function Settings() As clsPluginSettings
        Return clsPluginSettings.DeserializeFromXML(Stored)
    End Function

    ''' <summary>Answers the device dialog, once it shows, with the device at index and result.</summary>
    Private Sub AnswerDialog(result As DialogResult, index As Integer)
        ' Declared before the lambda is assigned, so the lambda can remove itself from Idle.
        Dim answer As EventHandler = Nothing
        answer = Sub()
                     ' Idle fires repeatedly; until the dialog is visible the handler does nothing
                     ' and stays attached.
                     Dim oForm = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = "Select the Customer Display to use")
                     If oForm Is Nothing Then Return
                     RemoveHandler Application.Idle, answer
                     CType(oForm.Controls.Find("cmbDevice", True)(0), ComboBox).SelectedIndex = index
                     ' Setting DialogResult on a modal form closes it, so ShowDialog returns this
                     ' result.
                     oForm.DialogResult = result
                 End Sub
        AddHandler Application.Idle, answer
    End Sub

    Private Class Scale
        Implements iCDWeightDisplay
        Public ReadOnly Property ItemDesc As String = "Apples" Implements iCDWeightDisplay.ItemDesc
        Public ReadOnly Property Weight As Decimal = 0.5D Implements iCDWeightDisplay.Weight
        Public ReadOnly Property UnitPrice As Decimal = 4D Implements iCDWeightDisplay.UnitPrice
        ''' <summary>
        ''' Fixed rather than computed, so the display is shown to use the value handed in.
        ''' </summary>
        Public ReadOnly Property TotValue As Decimal = 2D Implements iCDWeightDisplay.TotValue
    End Class

    <Fact>
    Public Sub InitCD_WithStoredName_OpensItAndShowsCopyrightCentred()
        Start("SimulatedDisplay2x20")
        ' Both rows are cut to the 20 columns of the display.
        Assert.Equal({"(c)  NORVORA Softwar", " Tel. +356 21000000 "}, Screen())
    End Sub

    <Fact>
    Public Sub DeviceDialog_CancelOpensNothing_OkStoresTheChoiceAndOpensIt()
        Stored = New clsPluginSettings().SerializeToXML
        AnswerDialog(DialogResult.Cancel, 1)
        Plugin.InitCD(Tran, Source)
        ' After Cancel nothing is printed and no device name is stored.
        Assert.Equal("", Out.ToString)
        Assert.Null(Settings.DeviceName)

        AnswerDialog(DialogResult.OK, 1)
        Plugin.InitCD(Tran, Source)
        Assert.Equal("SimulatedDisplay1x16", Settings.DeviceName)
        ' Index 1 is the 1x16 display in the stub's list order; it has one row, so only one row is
        ' read.
        Assert.Equal({"(c)  NORVORA Sof"}, Screen(1))
    End Sub

    <Fact>
    Public Sub Item_ShowsTheGivenItem_OrTheCurrentRow()
        Start("SimulatedDisplay2x20")
        Tran.TransactionLines.Add(New IBS_DAL.Item With {.Description = "Coffee", .Qty = 2, .PriceTI = 1.5D})
        Tran.TransactionLines.Add(New IBS_DAL.Item With {.Description = "Tea", .Qty = 1, .PriceTI = 2.255D})
        Plugin.DisplayPOSEvent(enumCDMessageType.Item, Tran.TransactionLines(0))
        Assert.Equal({"Coffee              ", "2   @  1.50  =  3.00"}, Screen())

        Source.Position = 1
        Plugin.DisplayPOSEvent(enumCDMessageType.Item, Nothing)
        ' 2.255 rounds away from zero to 2.26, and so does the line total 1 × 2.255.
        Assert.Equal({"Tea                 ", "1   @  2.26  =  2.26"}, Screen())
    End Sub

    <Fact>
    Public Sub Weight_ShowsTheWeighedItemAsHandedIn()
        Start("SimulatedDisplay2x20")
        Plugin.DisplayPOSEvent(enumCDMessageType.Weight, New Scale)
        Assert.Equal({"Apples              ", "0.5    @   4   =   2"}, Screen())
    End Sub

    <Fact>
    Public Sub Tender_ShowsTheTotal_WithChangeExactTenderOrShortBy()
        Start("SimulatedDisplay2x20")
        ' Each pair is the change and the expected second row: positive shows Change, zero shows
        ' Exact Tender, negative shows Short by with the amount as a positive number.
        For Each c In {({3D, "        Change: 3.00"}), ({0D, "        Exact Tender"}), ({-2.5D, "      Short by: 2.50"})}
            Plugin.DisplayPOSEvent(enumCDMessageType.TenderAmount, New IBS.frmTendered With {.Amount = 10, .Change = c(0), .oDecimalAccuracy = Tran.DALineTotals})
            Assert.Equal({"        Total: 10.00", c(1)}, Screen())
        Next
    End Sub

    <Fact>
    Public Sub ThankYou_IsShownCentred_HalfSpacesRoundedToEven()
        Start("SimulatedDisplay2x20")
        Plugin.DisplayPOSEvent(enumCDMessageType.ThankYou, Nothing)
        ' "Thank You" leaves 11 of 20 columns spare, and 5.5 becomes 6 on the left; "Please call
        ' again" leaves 3, and 1.5 becomes 2.
        Assert.Equal({"      Thank You     ", "  Please call again "}, Screen())
    End Sub

    <Fact>
    Public Sub Copyright_IsShownAndClosesTheDisplay()
        Start("SimulatedDisplay2x20")
        Plugin.DisplayPOSEvent(enumCDMessageType.ThankYou, Nothing)
        Plugin.DisplayPOSEvent(enumCDMessageType.Copyright, Nothing)
        Assert.Equal({"(c)  NORVORA Softwar", " Tel. +356 21000000 "}, Screen())
        Dim shown = Out.ToString
        Plugin.DisplayPOSEvent(enumCDMessageType.ThankYou, Nothing)
        Assert.Equal(shown, Out.ToString)
    End Sub

    <Fact>
    Public Sub EditSettings_OkSavesTheEdits_CancelLeavesThem()
        Stored = New clsPluginSettings With {.SortOrder = 1}.SerializeToXML
        Dim cancel = True
        AddHandler Plugin.PropertyGridSettings, Sub(sender, e)
                                                    ' Sender is typed as Object, so SortOrder is set
                                                    ' late-bound on the settings object the plug-in
                                                    ' passes.
                                                    sender.SortOrder = 7
                                                    e.Cancel = cancel
                                                End Sub
        Plugin.EditSettings()
        Assert.Equal(1, Settings.SortOrder)
        ' After a cancel, neither the stored XML nor the plug-in's value takes the edit.
        Assert.Equal(1, Plugin.SortOrder)

        cancel = False
        Plugin.EditSettings()
        Assert.Equal(7, Settings.SortOrder)
        Assert.Equal(7, Plugin.SortOrder)
    End Sub

    <Fact>
    Public Sub Identity_NameUidAndLogo()
        Assert.Equal("Customer Display OPOS", CType(Plugin, IIBSPI).Name)
        Assert.Equal(New Guid("7467da82-f08b-4cf0-a01f-ac64b7fad56c"), Plugin.UID)
        Assert.True(Plugin.Logo.Width > 0)
    End Sub

    <Fact>
    Public Sub StoredName_UnknownIsReportedAndOpensNothing_OtherCaseMatches()
        Start("NoSuchDisplay")
        Plugin.DisplayPOSEvent(enumCDMessageType.Item, New IBS_DAL.Item With {.Description = "Coffee"})
        Plugin.DisplayPOSEvent(enumCDMessageType.Item, Nothing)
        Assert.Equal("", Out.ToString)
        ' The unknown name is reported once, though two display events follow, and neither event
        ' prints anything.
        Assert.Equal("ERROR: Invalid Customer Display Service Object Name: 'NoSuchDisplay'." & Environment.NewLine, Err.ToString)

        Plugin = Host()
        ' The name differs from the device only in letter case and still opens it.
        Start("simulateddisplay1X16")
        Assert.Equal({"(c)  NORVORA Sof"}, Screen(1))
    End Sub

    <Fact>
    Public Sub Rows_TooLongTextIsCut_RowBeyondTheDisplayIsSkipped()
        Start("SimulatedDisplay2x20")
        Plugin.DisplayPOSEvent(enumCDMessageType.Item, New IBS_DAL.Item With {.Description = "Extra large cappuccino", .Qty = 12345, .PriceTI = 1234.56D})
        ' Qty 12345 and price 1234.56 give a total of 15240643.20, so the row is cut at 20
        ' columns.
        Assert.Equal({"Extra large cappucci", "12345@1234.56=152406"}, Screen())

        Plugin = Host()
        Start("SimulatedDisplay1x16")
        Plugin.DisplayPOSEvent(enumCDMessageType.Item, New IBS_DAL.Item With {.Description = "Coffee", .Qty = 2, .PriceTI = 1.5D})
        ' The second row does not exist on a one-row display, so it is left out without an error.
        Assert.Equal({"Coffee          "}, Screen(1))
        Assert.Equal("", Err.ToString)
    End Sub

    <Fact>
    Public Sub UnhandledMessageType_IsReportedNotLogged()
        ' 99 is no member of the enumeration.
        Plugin.DisplayPOSEvent(CType(99, enumCDMessageType), Nothing)
        Assert.Equal("ERROR: Message Type '99' is unhandled!" & Environment.NewLine, Err.ToString)
    End Sub

    <Fact>
    Public Sub ExceptionWhileDisplaying_IsLogged_ItsTextShownOnlyToADealer()
        For Each dealer In {False, True}
            IBS.Main.oApp.UserInfo.IsDealer = dealer
            Err.GetStringBuilder.Clear()
            ' A string where an Item is expected raises InvalidCastException inside the plug-in,
            ' which logs it instead of throwing.
            Plugin.DisplayPOSEvent(enumCDMessageType.Item, "not an item")
            Dim lines = Err.ToString.Split({Environment.NewLine}, StringSplitOptions.None)
            Assert.Contains(lines, Function(f) f.StartsWith("LOG: System.InvalidCastException"))
            Assert.Contains("Displaying a POS Message on the Customer Display!", lines)
            ' A dealer gets one more ERROR line than other users.
            Assert.Equal(If(dealer, 2, 1), lines.Count(Function(f) f.StartsWith("ERROR: ")))
        Next
    End Sub

    <Fact>
    Public Sub Settings_FailWithNoHandler_NoValueReturned_OrASaveTheHostRefuses()
        ' A plug-in with no handler fails, and one whose handler returns Nothing fails with
        ' another message.
        Assert.Equal("Event 'SettingsAction' is not handled!", Assert.Throws(Of Exception)(Function() New PI().Enabled).Message)
        Assert.Equal("Could not get Settigns for this Plugin!", Assert.Throws(Of Exception)(Function() Plugin.Enabled).Message)
        ' InitCD logs the failure and reports it rather than throwing.
        Plugin.InitCD(Tran, Source)
        Assert.Contains("LOG: System.Exception: Could not get Settigns for this Plugin!", Err.ToString)
        Assert.Contains("opening the Customer Display!", Err.ToString)

        Dim refuse As New PI
        ' Get is answered with default settings, but Set gets Nothing back, which SaveSettings
        ' treats as a refused save.
        AddHandler refuse.SettingsAction, Sub(sender, e) e.SettingValue = If(e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.Get, New clsPluginSettings().SerializeToXML, Nothing)
        Assert.False(refuse.Enabled)
        Assert.Equal("Could not save Settigns for this Plugin!", Assert.Throws(Of Exception)(Sub() refuse.SaveSettings()).Message)
    End Sub

End Class
