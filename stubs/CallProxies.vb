' Stand-ins for the program's call proxies: each does the one framework call that its call
' sites show (frmMain.8, RfidReader.7). The colour getters give the colours of the run states
' that frmMain.8's UpdateStateDisplay paints, in the program's own palette (frmMain.10).
Namespace Global.Holders

    Friend Module InstanceHolder0142
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control)
            target.SuspendLayout()
        End Sub
    End Module

    Friend Module InstanceHolder0833
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control)
            target.ResumeLayout()
        End Sub
    End Module

    Friend Module InstanceHolder133
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control)
            target.Refresh()
        End Sub
    End Module

    Friend Module InstanceHolder027
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(item As ListViewItem, color As Color)
            item.BackColor = color
        End Sub
    End Module

    Friend Module InstanceHolder1282
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control, visible As Boolean)
            target.Visible = visible
        End Sub
    End Module

    Friend Module ThemeAnchor
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control, enabled As Boolean)
            target.Enabled = enabled
        End Sub
    End Module

    Friend Module InstanceHolder143
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As ButtonBase, image As Image)
            target.Image = image
        End Sub
    End Module

    Friend Module Sentinel077
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control, color As Color)
            target.ForeColor = color
        End Sub
    End Module

    Friend Module Sentinel024
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(target As Control, color As Color)
            target.BackColor = color
        End Sub
    End Module

    Friend Module InstanceHolder0342
        Public Sub c6f78ea2e9481a70c65f0900b86da1614(list As List(Of Byte))
            list.Clear()
        End Sub
    End Module

    Friend Module InstanceHolder1412
        Public Function ce94284ffc3852a7e883c6b4408225146(message As String) As Exception
            Return New InvalidOperationException(message)
        End Function
    End Module

    ' Fore colour of the Initializing, Running and Paused states.
    Friend Module Sentinel152
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.Black
        End Function
    End Module

    ' Fore colour of the Stopped and Complete states.
    Friend Module InstanceHolder082
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.White
        End Function
    End Module

    ' Back colour of the Initializing state.
    Friend Module InstanceHolder0723
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.Yellow
        End Function
    End Module

    ' Back colour of the Stopped state.
    Friend Module ClaimAnchor
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.Red
        End Function
    End Module

    ' Back colour of the Running state.
    Friend Module InstanceHolder0733
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.LimeGreen
        End Function
    End Module

    ' Back colour of the Paused state.
    Friend Module Sentinel054
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.Orange
        End Function
    End Module

    ' Back colour of the Complete state.
    Friend Module DefaultHolder121
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.Blue
        End Function
    End Module

    ' Colour of a completed order or line item row.
    Friend Module InstanceHolder0952
        Public Function ce94284ffc3852a7e883c6b4408225146() As Color
            Return Color.PaleGreen
        End Function
    End Module

End Namespace
