' Stand-in for Point of Service for .NET (Microsoft.PointOfService), which no registry serves.
' The line display is a device, so this is a simulated one: it keeps Rows x Columns characters and
' prints the whole display to standard output after each change, so a run shows what the customer
' sees.
Namespace Microsoft.PointOfService

    Public Enum DeviceCompatibilities
        OposAndCompatibilityLevel1 = 3
    End Enum

    Public Enum ControlState
        Closed
        Idle
        Busy
    End Enum

    Public Enum DisplayCursors
        None
    End Enum

    Public Enum DisplayTextMode
        Normal
    End Enum

    Public Class DeviceInfo
        Public ReadOnly Property ServiceObjectName As String
        Friend ReadOnly Rows, Columns As Integer

        Friend Sub New(name As String, rows As Integer, columns As Integer)
            ServiceObjectName = name
            Me.Rows = rows
            Me.Columns = columns
        End Sub
    End Class

    Public Class PosExplorer
        ' The simulated line displays, of two sizes.
        Private Shared ReadOnly LineDisplays As DeviceInfo() = {New DeviceInfo("SimulatedDisplay2x20", 2, 20), New DeviceInfo("SimulatedDisplay1x16", 1, 16)}

        ''' <summary>
        ''' The compatibility argument is ignored and a List is returned; Point of Service for .NET
        ''' returns a DeviceCollection.
        ''' </summary>
        Public Function GetDevices(type As String, compatibility As DeviceCompatibilities) As List(Of DeviceInfo)
            Return If(type = "LineDisplay", LineDisplays.ToList, New List(Of DeviceInfo))
        End Function

        Public Function CreateInstance(device As DeviceInfo) As LineDisplay
            Return New LineDisplay(device)
        End Function
    End Class

    Public Class LineDisplay
        Private ReadOnly Device As DeviceInfo
        Private ReadOnly Lines As String()
        Private Claimed, Enabled As Boolean

        Public Property State As ControlState = ControlState.Closed
        Public Property FreezeEvents As Boolean
        Public Property CursorType As DisplayCursors

        Friend Sub New(device As DeviceInfo)
            Me.Device = device
            Lines = Enumerable.Repeat(New String(" "c, device.Columns), device.Rows).ToArray
        End Sub

        Public ReadOnly Property Rows As Integer
            Get
                Return Device.Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Integer
            Get
                Return Device.Columns
            End Get
        End Property

        Public Sub Open()
            State = ControlState.Idle
        End Sub

        Public Sub Claim(timeout As Integer)
            ' The timeout is ignored, and a closed device gives InvalidOperationException, where
            ' Point of Service for .NET raises PosControlException.
            If State = ControlState.Closed Then Throw New InvalidOperationException("The device is not open.")
            Claimed = True
        End Sub

        Public Property DeviceEnabled As Boolean
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                ' Enabling an unclaimed device gives InvalidOperationException here; Point of
                ' Service for .NET raises PosControlException.
                If value AndAlso Not Claimed Then Throw New InvalidOperationException("The device is not claimed.")
                Enabled = value
            End Set
        End Property

        Public Sub ClearText()
            For i = 0 To Rows - 1
                Lines(i) = New String(" "c, Columns)
            Next
            Show()
        End Sub

        ''' <summary>Writes text at a 0-based row and column, clipped to the display's width.</summary>
        Public Sub DisplayTextAt(row As Integer, column As Integer, text As String, attribute As DisplayTextMode)
            Dim written = Lines(row).Substring(0, column) & text
            Lines(row) = (written & Lines(row).Substring(Math.Min(written.Length, Columns))).Substring(0, Columns)
            Show()
        End Sub

        Public Sub Close()
            Enabled = False
            Claimed = False
            State = ControlState.Closed
        End Sub

        Private Sub Show()
            Console.WriteLine("+" & New String("-"c, Columns) & "+ " & Device.ServiceObjectName)
            For Each line In Lines
                Console.WriteLine("|" & line & "|")
            Next
            Console.WriteLine("+" & New String("-"c, Columns) & "+")
        End Sub
    End Class

End Namespace
