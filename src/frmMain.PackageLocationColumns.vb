' Builds a text-box grid column from this builder's header text, bound property name and width,
' using one alignment for both header and body cells.
Partial Public Class frmMain
    Inherits Form

#Region "Package Location View"

    Partial Public Class PackageLocationView

        Partial Private NotInheritable Class ColumnBuilder

#Region "Grid Population Methods"

            ''' <summary>
            ''' Each call returns a new column, so repeated calls give separate columns rather than
            ''' one shared instance.
            ''' </summary>
            Public Function CreateColumn() As DataGridViewColumn
                Dim b As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn
                b.HeaderText = HeaderText
                b.DataPropertyName = DataPropertyName
                b.Width = Width
                b.HeaderCell.Style.Alignment = Alignment
                b.DefaultCellStyle.Alignment = Alignment
                Return b
            End Function
#End Region

        End Class

    End Class

#End Region

End Class
