' Stand-in for the framework library J2 of the host program, which is not to be had:
' only the members that the plug-in and the example call.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32

Namespace J2
    Public Class myUserControl
        Inherits UserControl
    End Class

    Public Class myListBox
        Inherits ListBox
        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>The rows' height with the border, as .NET counts it; Mono's leaves the border out.</summary>
        Public Shadows ReadOnly Property PreferredHeight As Integer
            Get
                Return MyBase.PreferredHeight + Height - ClientSize.Height
            End Get
        End Property
    End Class

    Public Class myNumericUpDown
        Inherits NumericUpDown
    End Class
    Public Class myLabel
        Inherits Label
    End Class
    Public Class myFlowLayoutPanel
        Inherits FlowLayoutPanel
    End Class
    Public Class myPictureButton
        Inherits PictureBox
    End Class

    ''' <summary>A header line: its button shows the header text and flips Status when clicked.</summary>
    Public Class ucShowHideLine
        Inherits UserControl
        Public Enum enumStatus
            Show
            Hide
        End Enum
        Public Event StatusChanged(sender As Object, e As J2EventArg.DataChangedEventArgs)
        Private ReadOnly btnToggle As New Button With {.Dock = DockStyle.Top, .AutoSize = True, .FlatStyle = FlatStyle.Flat, .TextAlign = ContentAlignment.MiddleLeft}
        Private _HeaderText As String = ""
        Private _Status As enumStatus = enumStatus.Show

        Public Sub New()
            btnToggle.FlatAppearance.BorderSize = 0
            AddHandler btnToggle.Click, Sub() Status = If(Status = enumStatus.Show, enumStatus.Hide, enumStatus.Show)
            Controls.Add(btnToggle)
            ShowText()
        End Sub

        Public Property HeaderText As String
            Get
                Return _HeaderText
            End Get
            Set(value As String)
                _HeaderText = value
                ShowText()
            End Set
        End Property

        Public Property Status As enumStatus
            Get
                Return _Status
            End Get
            Set(value As enumStatus)
                If value = _Status Then Exit Property
                _Status = value
                ShowText()
                RaiseEvent StatusChanged(Me, New J2EventArg.DataChangedEventArgs With {.NowData = value})
            End Set
        End Property

        Private Sub ShowText()
            btnToggle.Text = If(_Status = enumStatus.Show, "[-] ", "[+] ") & _HeaderText
        End Sub
    End Class

    ''' <summary>A form that keeps values of its own in the current user's registry.</summary>
    Public Class myBaseForm
        Inherits Form
        Private ReadOnly Property RegKeyPath As String
            Get
                Return "Software\J2\Forms\" & Name
            End Get
        End Property

        Public Function GetFormRegKeyValue(ValueName As String) As String
            Using oKey = Registry.CurrentUser.OpenSubKey(RegKeyPath)
                Return If(oKey Is Nothing, Nothing, CStr(oKey.GetValue(ValueName)))
            End Using
        End Function

        Public Sub PutFormRegKeyValue(ValueName As String, Value As String)
            Using oKey = Registry.CurrentUser.CreateSubKey(RegKeyPath)
                oKey.SetValue(ValueName, Value)
            End Using
        End Sub
    End Class

    Public Class mySortableBindingList(Of T)
        Inherits BindingList(Of T)
    End Class

    Public Class clsApp
        Public Property AppName As String = ""
        Public Property UserInfo As New clsUserInfo
    End Class
    Public Class clsUserInfo
        Public Property IsDealer As Boolean
    End Class

    Public Module J2_Lib
        ''' <summary>The running application, set by the host program; Nothing before.</summary>
        Public oApp As clsApp = Nothing

        Public Function DebugMode() As Boolean
            Return Debugger.IsAttached
        End Function

        <Extension>
        Public Function LastWriteTime(oAssembly As Reflection.Assembly) As DateTime
            Return IO.File.GetLastWriteTime(oAssembly.Location)
        End Function

        <Extension>
        Public Function AssemblyVersion(oAssembly As Reflection.Assembly) As Version
            Return oAssembly.GetName.Version
        End Function

        Public Class Filter_Helper
            <Serializable>
            Public Class StringValue
                Public Property Value As String = ""
            End Class
        End Class
    End Module

    Public Module J2Logs
        Public Sub LogError(ex As Exception)
            IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "J2Errors.log"), String.Format("{0:u} {1}{2}", Now, ex, Environment.NewLine))
        End Sub
    End Module

    Public Module StringExtensions
        <Extension>
        Public Function FormatWith(Text As String, ParamArray Args() As Object) As String
            Return String.Format(Text, Args)
        End Function
    End Module
End Namespace

Namespace J2.J2Errors
    Public Class myAppException
        Inherits Exception
    End Class
    Public Class ThreadAborted
        Inherits Exception
    End Class
End Namespace

Namespace J2.J2EventArg
    Public Class DataChangedEventArgs
        Inherits EventArgs
        Public Property NowData As Object
    End Class
End Namespace

Namespace J2.J2Dialogue
    Public Module modDialogues
        Public Sub ErrorMsg(Text As String)
            MessageBox.Show(Text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Module
End Namespace
