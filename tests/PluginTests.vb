Imports IBSPI
Imports J2_CD_OPOS_PI

''' <summary>
''' Drives the plug-in as a host does: answers its SettingsAction events from a stored XML value and
''' reads the simulated display back from standard output.
''' </summary>
Public Class PluginTests

    Private ReadOnly Out As New IO.StringWriter
    Private ReadOnly Err As New IO.StringWriter
    Private ReadOnly Plugin As New PI
    Private Stored As String
    Private ReadOnly Tran As New IBS_DAL.Transaction2 With {.DAQty = New NORVORA.DecimalAccuracy(0), .DAUnitPrice = New NORVORA.DecimalAccuracy(2), .DALineTotals = New NORVORA.DecimalAccuracy(2)}
    Private ReadOnly Source As New BindingSource(Tran.TransactionLines, Nothing)

    Public Sub New()
        Console.SetOut(Out)
        Console.SetError(Err)
        IBS.Main.oApp.UserInfo.IsDealer = False
        AddHandler Plugin.SettingsAction, Sub(sender, e)
                                              If e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.Get Then e.SettingValue = Stored Else Stored = e.SettingValue
                                          End Sub
    End Sub

    Private Sub Start(deviceName As String)
        Stored = New clsPluginSettings With {.DeviceName = deviceName}.SerializeToXML
        Plugin.InitCD(Tran, Source)
    End Sub

    ''' <summary>The rows the display shows now.</summary>
    Private Function Screen(Optional rows As Integer = 2) As String()
        Dim lines = Out.ToString.Split({Environment.NewLine}, StringSplitOptions.None).Where(Function(f) f.StartsWith("|")).ToArray
        Return lines.Skip(lines.Length - rows).Select(Function(f) f.Trim("|"c)).ToArray
    End Function

    <Fact>
    Public Sub InitCD_WithStoredName_OpensItAndShowsCopyrightCentred()
        Start("SimulatedDisplay2x20")
        Assert.Equal({"(c)  NORVORA Softwar", " Tel. +356 21000000 "}, Screen())
    End Sub

End Class
