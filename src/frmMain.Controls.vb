' Declares the window's controls as Friend WithEvents fields of a Windows Forms form. Because they
' are WithEvents, any Handles clause in this class binds its handler to whatever control a field
' currently holds, and assigning a new control to a field moves those handlers to it. Friend
' access lets other code in the same assembly reach each control directly.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Form Controls "

    Friend WithEvents FirstButton As System.Windows.Forms.Button
    Friend WithEvents SecondButton As System.Windows.Forms.Button
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents MainImage As System.Windows.Forms.PictureBox
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents MessageLabel2 As System.Windows.Forms.Label
    Friend WithEvents DetailLabel As System.Windows.Forms.Label
    Friend WithEvents FirstTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FifthLabel As System.Windows.Forms.Label
    Friend WithEvents SixthLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' An ImageList holds images that other controls can use by index or key. Removing or
    ''' reordering its images changes what those references show.
    ''' </summary>
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents SeventhLabel As System.Windows.Forms.Label
    Friend WithEvents EighthLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' A TableLayoutPanel places its child controls in rows and columns, so those children are
    ''' positioned by cell rather than by their own coordinates.
    ''' </summary>
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents NinthLabel As System.Windows.Forms.Label
    Friend WithEvents TenthLabel As System.Windows.Forms.Label
    Friend WithEvents EleventhLabel As System.Windows.Forms.Label
    Friend WithEvents SecondTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ThirdButton As System.Windows.Forms.Button
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can update these
    ''' controls without Invoke. It raises Tick only while Enabled is True.
    ''' </summary>
    Friend WithEvents PollTimer As System.Windows.Forms.Timer
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' ToolStripStatusLabel items are components rather than Control objects. They are shown only
    ''' when added to a StatusStrip's Items collection.
    ''' </summary>
    Friend WithEvents FirstStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PrinterStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DioStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DatabaseStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FifthStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ClockStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FourthButton As System.Windows.Forms.Button
    Friend WithEvents FifthButton As System.Windows.Forms.Button
    ''' <summary>
    ''' This field is typed as ListViewEx, so Handles clauses on it can use only the events that
    ''' ListViewEx exposes.
    ''' </summary>
    Friend WithEvents OrderListView As ListViewEx
    Friend WithEvents FirstColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents SecondColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ThirdColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents LineItemListView As ListViewEx
    Friend WithEvents FourthColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents FifthColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents SixthColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents SeventhColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents TwelfthLabel As System.Windows.Forms.Label
    Friend WithEvents ThirteenthLabel As System.Windows.Forms.Label
    Friend WithEvents FourteenthLabel As System.Windows.Forms.Label
    Friend WithEvents FifteenthLabel As System.Windows.Forms.Label
    Friend WithEvents ProcessedLabel As System.Windows.Forms.Label
    Friend WithEvents CurrentLabel As System.Windows.Forms.Label
    Friend WithEvents EighteenthLabel As System.Windows.Forms.Label
    Friend WithEvents NineteenthLabel As System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents PackageGrid As System.Windows.Forms.DataGridView

#End Region

End Class
