' Stand-in for the maker's shared library (NORVORA), which no registry serves: only the members the
' plug-in calls. Messages and logs go to standard error.
Namespace NORVORA

    Public Module StringExtensions
        <Extension>
        Public Function IsNullOrEmpty(value As String) As Boolean
            Return String.IsNullOrEmpty(value)
        End Function

        <Extension>
        Public Function Left(value As String, length As Integer) As String
            Return If(value.Length > length, value.Substring(0, length), value)
        End Function
    End Module

    Public Module AssemblyExtensions
        <Extension>
        Public Function LastWriteTime(assembly As Assembly) As Date
            Return IO.File.GetLastWriteTime(assembly.Location)
        End Function

        <Extension>
        Public Function AssemblyVersion(assembly As Assembly) As Version
            Return assembly.GetName.Version
        End Function
    End Module

    Public Module Utility
        Public Function DebugMode() As Boolean
            Return Debugger.IsAttached
        End Function

        ''' <summary>The value's Description attribute, else its name.</summary>
        <Extension>
        Public Function GetDescription(value As [Enum]) As String
            Dim attribute = value.GetType.GetField(value.ToString)?.GetCustomAttribute(Of DescriptionAttribute)
            Return If(attribute Is Nothing, value.ToString, attribute.Description)
        End Function
    End Module

    ''' <summary>Rounds to a fixed number of decimal places and writes exactly that many.</summary>
    Public Class DecimalAccuracy
        Public Enum enumDAType
            Value
        End Enum

        Private ReadOnly Decimals As Integer

        Public Sub New(decimals As Integer)
            Me.Decimals = decimals
        End Sub

        Public Function NumRoundString(value As Decimal, type As enumDAType) As String
            Return Math.Round(value, Decimals, MidpointRounding.AwayFromZero).ToString("F" & Decimals)
        End Function
    End Class

    Public Class mySortableBindingList(Of T)
        Inherits BindingList(Of T)
    End Class

    ''' <summary>A dialog of labelled rows with OK (Enter) and Cancel (Escape) buttons.</summary>
    Public Class myAutoForm
        Inherits Form

        Private ReadOnly Rows As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2}

        Public Sub New()
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .Anchor = AnchorStyles.Right}
            buttons.Controls.AddRange({ok, cancel})
            Dim body As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8)}
            body.Controls.AddRange({Rows, buttons})
            Controls.Add(body)
            AcceptButton = ok
            CancelButton = cancel
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
        End Sub

        Public Sub AddControl(caption As String, control As Control)
            Rows.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
            Rows.Controls.Add(control)
        End Sub
    End Class

    Public Class myComboBox
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub
    End Class

End Namespace

Namespace NORVORA.J2Dialogue
    Public Module modDialogues
        Public Sub ErrorMsg(message As String)
            Console.Error.WriteLine("ERROR: " & message)
        End Sub
    End Module
End Namespace

Namespace NORVORA.J2Errors
    ''' <summary>An error meant for the user: shown as a plain message, not logged.</summary>
    Public Class myAppException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace NORVORA.J2Logs
    Public Module modLog
        Public Sub LogError(ex As Exception)
            Console.Error.WriteLine("LOG: " & ex.ToString)
        End Sub
    End Module
End Namespace
