' Hides optional rows of an overview grid by deleting them from a TableLayoutPanel and shifting
' later rows up. ConfigureOverview picks rows from feature flags and removes them from the highest
' index down, so each index passed still names its original row.
Namespace Controls
Public Class ucOverview
    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub ConfigureOverview(isDataLogger As Boolean, isBattery As Boolean, isMAC_IP As Boolean, isHardwareRev As Boolean)

        ' With the data logger flag off, both row 9 and row 7 are removed.
        If isDataLogger = False Then
            Call remove_row(9)

        End If
        If isBattery = False Then
            Call remove_row(8)
        End If

        If isDataLogger = False Then
            Call remove_row(7)
        End If
        If isMAC_IP = False Then
            Call remove_row(5)
            Call remove_row(4)
        End If
        If isHardwareRev = False Then
            Call remove_row(2)
        End If

    End Sub

    Public Sub remove_row(row_index_to_remove As Integer)

        ' A row index at or past RowCount leaves the layout unchanged.
        If row_index_to_remove < TableLayoutPanel1.RowCount Then

            For column_pointer = 0 To TableLayoutPanel1.ColumnCount - 1

                Dim control_to_remove As Control = TableLayoutPanel1.GetControlFromPosition(column_pointer, row_index_to_remove)

                TableLayoutPanel1.Controls.Remove(control_to_remove)

            Next

            ' Each later row moves up one; with RowCount 10 and row 4 removed, rows 5 to 9 become
            ' rows 4 to 8.
            For row_pointer = row_index_to_remove + 1 To TableLayoutPanel1.RowCount - 1

                For column_pointer = 0 To TableLayoutPanel1.ColumnCount - 1

                    Dim control_to_move As Control = TableLayoutPanel1.GetControlFromPosition(column_pointer, row_pointer)

                    If Not control_to_move Is Nothing Then
                        TableLayoutPanel1.SetRow(control_to_move, row_pointer - 1)

                    End If
                Next

            Next

            ' Dropping the last row style and slot leaves RowCount at 9 in that example.
            TableLayoutPanel1.RowStyles.RemoveAt(TableLayoutPanel1.RowCount - 1)
            TableLayoutPanel1.RowCount -= 1

        End If

    End Sub

End Class
End Namespace
