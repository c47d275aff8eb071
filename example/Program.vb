Imports IBSPI
Imports J2_CD_OPOS_PI
Imports J2BasePI

''' <summary>
''' The start: does a point-of-sale host's part for the plug-in and no more. Settings are kept in a
''' file in the current folder; commands are read from standard input, one a line.
''' </summary>
Module Program

    ''' <summary>
    ''' The path is relative, so the file is read and written in whatever folder the program runs
    ''' from; one file holds the XML of every setting name.
    ''' </summary>
    Private Const SettingsFile As String = "J2CDOPOSPI.settings.xml"

    ''' <summary>What the host's weighing screen hands in.</summary>
    Private Class WeightDisplay
        Implements iCDWeightDisplay
        Public Property ItemDesc As String Implements iCDWeightDisplay.ItemDesc
        Public Property Weight As Decimal Implements iCDWeightDisplay.Weight
        Public Property UnitPrice As Decimal Implements iCDWeightDisplay.UnitPrice
        ''' <summary>
        ''' Derived on each read rather than stored, so it always agrees with Weight and UnitPrice,
        ''' e.g. 0.5 × 4 = 2.
        ''' </summary>
        Public ReadOnly Property TotValue As Decimal Implements iCDWeightDisplay.TotValue
            Get
                Return Weight * UnitPrice
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The settings command shows a Windows Forms dialog and property grid, which expect a
    ''' single-threaded apartment.
    ''' </summary>
    <STAThread>
    Sub Main()
        Dim oPlugin As New PI
        ' Both handlers must be attached before anything reads settings; the tests show that
        ' reading Enabled without a SettingsAction handler throws, and the line below reads
        ' Enabled and SortOrder.
        AddHandler oPlugin.SettingsAction, AddressOf SettingsAction
        AddHandler oPlugin.PropertyGridSettings, AddressOf PropertyGridSettings

        Dim oBase As iJ2BasePI = oPlugin
        Console.WriteLine("{0} | {1} {2} ({3:yyyy-MM-dd}) | {4} | Enabled {5} | SortOrder {6} | Logo {7}", CType(oPlugin, IIBSPI).Name, oBase.AboutFullName, oBase.AboutVersion, oBase.AboutDate, oBase.UID, oBase.Enabled, oBase.SortOrder, oBase.Logo.Size)

        ' Whoever creates the transaction sets its decimal accuracies; here quantities, unit
        ' prices and line totals all round to two places.
        Dim oTransaction As New IBS_DAL.Transaction2 With {.DAQty = New NORVORA.DecimalAccuracy(2), .DAUnitPrice = New NORVORA.DecimalAccuracy(2), .DALineTotals = New NORVORA.DecimalAccuracy(2)}
        ' The plug-in gets this source as well as the transaction, so an Item event with no object
        ' can show the source's current row.
        Dim oSource As New BindingSource(oTransaction.TransactionLines, Nothing)
        oPlugin.InitCD(oTransaction, oSource)

        Dim line As String = Console.ReadLine
        While line IsNot Nothing
            ' The limit of four parts keeps the description's own spaces: "item 2 1.5 Iced latte"
            ' gives {"item", "2", "1.5", "Iced latte"}.
            Dim args = line.Split({" "c}, 4, StringSplitOptions.RemoveEmptyEntries)
            Try
                ' A blank line leaves no parts, so it falls to Case Else and is reported as
                ' unknown.
                Select Case If(args.Length = 0, "", args(0))
                    Case "item"
                        oTransaction.TransactionLines.Add(New IBS_DAL.Item With {.Qty = Number(args(1)), .PriceTI = Number(args(2)), .Description = args(3)})
                        ' Moves to the row just added, so Current, passed below, is the new item.
                        oSource.Position = oSource.Count - 1
                        oPlugin.DisplayPOSEvent(enumCDMessageType.Item, oSource.Current)
                    Case "current"
                        oPlugin.DisplayPOSEvent(enumCDMessageType.Item, Nothing)
                    Case "weight"
                        oPlugin.DisplayPOSEvent(enumCDMessageType.Weight, New WeightDisplay With {.Weight = Number(args(1)), .UnitPrice = Number(args(2)), .ItemDesc = args(3)})
                    Case "tender"
                        ' The amount due is the sum of Qty × PriceTI over all lines.
                        Dim total = oTransaction.TransactionLines.Sum(Function(f) f.TotValueTI)
                        ' Change is the amount handed over minus the total, e.g. 20 − 13.5 = 6.5;
                        ' it is negative when too little is handed over.
                        oPlugin.DisplayPOSEvent(enumCDMessageType.TenderAmount, New IBS.frmTendered With {.Amount = total, .Change = Number(args(1)) - total, .oDecimalAccuracy = oTransaction.DALineTotals})
                    Case "thanks"
                        oPlugin.DisplayPOSEvent(enumCDMessageType.ThankYou, Nothing)
                    Case "close"
                        oPlugin.DisplayPOSEvent(enumCDMessageType.Copyright, Nothing)
                    Case "settings"
                        oPlugin.EditSettings()
                    Case Else
                        Console.Error.WriteLine("Unknown command, skipped: " & line)
                End Select
            Catch ex As Exception When TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is FormatException
                Console.Error.WriteLine("Cannot read, skipped: " & line)
            End Try
            line = Console.ReadLine
        End While
    End Sub

    ''' <summary>
    ''' The invariant culture makes "1.5" read the same on any machine's regional settings.
    ''' </summary>
    Private Function Number(text As String) As Decimal
        Return Decimal.Parse(text, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Get reads the XML stored under the setting's name (a new clsPluginSettings while none is); Set stores it.</summary>
    Private Sub SettingsAction(sender As Object, e As PluginSettingsEventArgs)
        ' The file is loaded on every event, so a missing file yields an empty root and nothing is
        ' cached between calls.
        Dim oRoot = If(IO.File.Exists(SettingsFile), XElement.Load(SettingsFile), New XElement("settings"))
        Dim oStored = oRoot.Elements("setting").FirstOrDefault(Function(f) f.@name = e.SettingName)
        If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.Get Then
            ' While nothing is stored under the name, the plug-in receives the XML of default
            ' settings.
            e.SettingValue = If(oStored?.Value, New clsPluginSettings().SerializeToXML)
        Else
            ' Removing the old element first keeps one setting element per name; Save then
            ' rewrites the whole file.
            oStored?.Remove()
            oRoot.Add(New XElement("setting", New XAttribute("name", e.SettingName), e.SettingValue))
            oRoot.Save(SettingsFile)
        End If
    End Sub

    ''' <summary>Shows the settings object in a property grid; OK keeps the edits.</summary>
    Private Sub PropertyGridSettings(sender As Object, e As ComponentModel.CancelEventArgs)
        Using oForm As New NORVORA.myAutoForm With {.Text = "Settings"}
            oForm.AddControl("Settings:", New PropertyGrid With {.SelectedObject = sender, .Width = 400, .Height = 300})
            ' Any way of closing other than OK sets Cancel; the tests show the plug-in then keeps
            ' its previous settings.
            e.Cancel = oForm.ShowDialog() <> DialogResult.OK
        End Using
    End Sub

End Module
