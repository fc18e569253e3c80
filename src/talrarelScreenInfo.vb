' Exposes monitor layout to COM callers as an XML string. GetScreenInfo walks every attached
' screen and writes its primary flag, device name, working-area rectangle, and whether it is the
' current screen. The current screen comes from a held control when one exists, and otherwise is
' the primary screen.
Imports System.Windows.Forms

<ComClass(talrarelScreenInfo.ClassId, talrarelScreenInfo.InterfaceId, talrarelScreenInfo.EventsId)> _
Public Class talrarelScreenInfo
    Implements yIScreenInfo708PI3_1

#Region "COM GUIDs"
    Public Const ClassId As String = "71fa118f-59d1-4f4c-b3f6-1e181eb0634e"
    Public Const InterfaceId As String = "c37c5aaf-b09c-4a5a-a39d-ac2fb9b5eac8"
    Public Const EventsId As String = "13e20c28-84e7-459f-97a9-e39daa25ad71"
#End Region

    Private myControlReference As Control

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Ping() As Boolean Implements yIScreenInfo708PI3_1.Ping
        Return True
    End Function
    Public Function GetScreenInfo() As String Implements yIScreenInfo708PI3_1.GetScreenInfo
        Dim sb As New System.Text.StringBuilder

        sb.Append("<ScreensInfo>")
        For Each objS As Screen In Screen.AllScreens()
            sb.Append("<Screen>")
            ' Boolean values are written through their default ToString, as True or False.
            sb.AppendFormat("<Primary>{0}</Primary>", objS.Primary())
            sb.AppendFormat("<DeviceName>{0}</DeviceName>", StopAtNullChar(objS.DeviceName))
            ' Both names are trimmed at the first null character before comparing, so trailing
            ' padding cannot hide a match.
            sb.AppendFormat("<CurrentScreen>{0}</CurrentScreen>", StopAtNullChar(objS.DeviceName) = StopAtNullChar(Me.CurrentScreen.DeviceName))
            ' WorkingArea leaves out taskbars and docked bars, so these four values can be smaller
            ' or offset compared with the full Bounds.
            sb.AppendFormat("<Width>{0}</Width>", objS.WorkingArea.Width)
            sb.AppendFormat("<Height>{0}</Height>", objS.WorkingArea.Height)
            sb.AppendFormat("<Left>{0}</Left>", objS.WorkingArea.Left)
            sb.AppendFormat("<Top>{0}</Top>", objS.WorkingArea.Top)
            sb.Append("</Screen>")
        Next
        sb.Append("</ScreensInfo>")

        Return sb.ToString
    End Function

    Private ReadOnly Property CurrentScreen() As Screen
        Get
            If (myControlReference Is Nothing) Then
                Return Screen.PrimaryScreen
            Else
                Return Screen.FromControl(myControlReference)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Cuts the string at its first null character, so "AB" followed by a null and then "C" becomes
    ''' "AB"; a string with no null comes back unchanged.
    ''' </summary>
    Private Function StopAtNullChar(ByVal Input As String) As String
        Dim index As Integer = Input.IndexOf(vbNullChar)

        If (index = -1) Then
            Return Input
        Else
            Return Input.Substring(0, index)
        End If
    End Function

End Class
