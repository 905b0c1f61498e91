Imports AxMSFlexGridLib
Imports System.Drawing.Color
Imports Chilkat
Imports System.Drawing.Printing

Public Class FormStatus
#Region "Consts"
   ''' <summary>
   ''' Shown in the window title that FillStatusForm sets, after the "JBClock Finger V" prefix.
   ''' </summary>
   Private Const STR_VERSION As String = "1.20"

#End Region

#Region "Grid cells cols, rows"

   '' This module expects the grid sizes to be as defined here in the read grid
   '' if this is not the case - this must be removed !!!

   Private f_in_fill As Boolean
   '' constants
   Private Const MAX_WORKERS_IN_GRID As Integer = 50

   ''' <summary>
   ''' Zero-based grid column indexes; they only hold while FillStatusForm sets Cols to 10, which
   ''' makes 9 the last valid column.
   ''' </summary>
   Private Const COL_WORKER_NUMBER As Integer = (0)
   Private Const COL_CODE_MIUN As Integer = (1)
   Private Const COL_SHEM_OVED As Integer = (2)
   Private Const COL_CARD_1 As Integer = (3)
   Private Const COL_CARD_2 As Integer = (4)
   Private Const COL_CARD_3 As Integer = (5)
   Private Const COL_LAST_ENTRY_EXIT_TIME As Integer = (6)
   Private Const COL_LAST_DIR As Integer = (7)
   Private Const COL_LAST_FINGER_INDEX As Integer = (8)
   Private Const COL_FILE_INDEX As Integer = (9)

   '' rows
   Private Const ROW_CAPTION As Integer = (0)

#End Region

#Region " Strings Consts "

   ''' <summary>
   ''' Caption texts written into row 0, one per column constant above.
   ''' </summary>
   Private Const MSG_HEB_MISPAR_OVED As String = "#"
   Private Const MSG_HEB_CODE_MIUN As String = "קוד"
   Private Const MSG_HEB_WORKER_NAME As String = "שם עובד"
   Private Const MSG_HEB_CARD_NUM_1 As String = "כרטיס 1"
   Private Const MSG_HEB_CARD_NUM_2 As String = "כרטיס 2"
   Private Const MSG_HEB_CARD_NUM_3 As String = "כרטיס 3"
   Private Const MSG_HEB_TIME As String = "תאריך/שעה"
   Private Const MSG_HEB_DIR As String = "כיוון"
   Private Const MSG_HEB_FILE_INDEX As String = "אינדקס"
   Private Const MSG_HEB_LAST_FINGER_INDEX As String = "אצבע"

   ''' <summary>
   ''' Direction texts for the direction column; the entry text also sets a green cell, and the exit
   ''' text a red or white one.
   ''' </summary>
   Private Const MSG_HEB_COL_IRUA_ENTRY As String = "כניסה"
   Private Const MSG_HEB_COL_IRUA_EXIT As String = "יציאה"
#End Region

   ''' <summary>
   ''' Rebuilds the whole grid on every call. It clears it, sets 10 columns and 51 rows (one caption
   ''' row plus MAX_WORKERS_IN_GRID), then fills grid row i+1 from WorkersTransactionsArray(i) for i
   ''' from 0 to 49. The array must therefore hold at least 50 entries. The start and end are
   ''' written to the log.
   ''' </summary>
   Public Sub FillStatusForm()
      Dim iWorkerIndex As Integer
      Dim tmpStr As String
      Dim str2 As String
      Dim year As Integer
      Dim day As Integer

      Dim month As Integer
      Dim myDateTime As DateTime

      WriteToLogFile1("start StatusDlg:FillStatusForm")

      ' Raised for the whole fill and lowered again at the end.
      f_in_fill = True

      If b_ptiha_device_hitsliha Then
         str2 = "- USB Connected"
      Else
         str2 = "- USB Not Connected"
      End If
      str2 = ""
      ' With str2 empty at this point, the title reads "JBClock Finger V1.20 " with a trailing
      ' space.
      tmpStr = "JBClock Finger V" & STR_VERSION & " " & str2
      Me.Text = tmpStr
      '' FIRST !!! clear grid - everything !!!
      AxMSFlexGrid1.Clear()

      '' columns
      AxMSFlexGrid1.Cols = 10

      '' rows
      AxMSFlexGrid1.Rows = MAX_WORKERS_IN_GRID + 1

      '' set columns width
      AxMSFlexGrid1.ColWidth(COL_WORKER_NUMBER) = 500
      ' Widths are in twips and add up to 10300 across the ten columns, with the name column
      ' taking 3000 of them.
      AxMSFlexGrid1.ColWidth(COL_CODE_MIUN) = 600
      AxMSFlexGrid1.ColWidth(COL_SHEM_OVED) = 3000
      AxMSFlexGrid1.ColWidth(COL_CARD_1) = 700
      AxMSFlexGrid1.ColWidth(COL_CARD_2) = 700
      AxMSFlexGrid1.ColWidth(COL_CARD_3) = 700
      AxMSFlexGrid1.ColWidth(COL_LAST_ENTRY_EXIT_TIME) = 2000
      AxMSFlexGrid1.ColWidth(COL_LAST_DIR) = 700
      AxMSFlexGrid1.ColWidth(COL_LAST_FINGER_INDEX) = 700
      AxMSFlexGrid1.ColWidth(COL_FILE_INDEX) = 700

      '' align
      AxMSFlexGrid1.ColAlignment(COL_WORKER_NUMBER) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_CODE_MIUN) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      ' Only the name column uses general alignment; every other column is centred.
      AxMSFlexGrid1.ColAlignment(COL_SHEM_OVED) = MSFlexGridLib.AlignmentSettings.flexAlignGeneral
      AxMSFlexGrid1.ColAlignment(COL_CARD_1) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_CARD_2) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_CARD_3) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_LAST_ENTRY_EXIT_TIME) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_LAST_DIR) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_LAST_FINGER_INDEX) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
      AxMSFlexGrid1.ColAlignment(COL_FILE_INDEX) = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter

      '' columns titles
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_WORKER_NUMBER) = MSG_HEB_MISPAR_OVED
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_CODE_MIUN) = MSG_HEB_CODE_MIUN
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_SHEM_OVED) = MSG_HEB_WORKER_NAME
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_CARD_1) = MSG_HEB_CARD_NUM_1
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_CARD_2) = MSG_HEB_CARD_NUM_2
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_CARD_3) = MSG_HEB_CARD_NUM_3
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_LAST_ENTRY_EXIT_TIME) = MSG_HEB_TIME
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_LAST_DIR) = MSG_HEB_DIR
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_LAST_FINGER_INDEX) = MSG_HEB_LAST_FINGER_INDEX
      AxMSFlexGrid1.TextMatrix(ROW_CAPTION, COL_FILE_INDEX) = MSG_HEB_FILE_INDEX

      '' set rows

      For iWorkerIndex = 0 To MAX_WORKERS_IN_GRID - 1

         ' worker index column
         tmpStr = iWorkerIndex.ToString
         ' The number column shows the zero-based array index, so grid row 1 reads "0" and row 50
         ' reads "49".
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_WORKER_NUMBER) = tmpStr

         ' code_miun
         tmpStr = WorkersTransactionsArray(iWorkerIndex).code_miun.ToString
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_CODE_MIUN) = tmpStr

         ' The name and the three card numbers are stored as arrays with separate length fields,
         ' and both are passed to ArrayToString for each cell.
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_SHEM_OVED) = _
            ArrayToString(WorkersTransactionsArray(iWorkerIndex).worker_name, WorkersTransactionsArray(iWorkerIndex).worker_nameLen)

         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_CARD_1) = _
            ArrayToString(WorkersTransactionsArray(iWorkerIndex).misparey_cartis(0).mispar_cartis, _
            WorkersTransactionsArray(iWorkerIndex).misparey_cartis(0).mispar_cartisLen)
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_CARD_2) = _
            ArrayToString(WorkersTransactionsArray(iWorkerIndex).misparey_cartis(1).mispar_cartis, _
            WorkersTransactionsArray(iWorkerIndex).misparey_cartis(1).mispar_cartisLen)
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_CARD_3) = _
            ArrayToString(WorkersTransactionsArray(iWorkerIndex).misparey_cartis(2).mispar_cartis, _
            WorkersTransactionsArray(iWorkerIndex).misparey_cartis(2).mispar_cartisLen)

         ' Finger and file index are shown as their plain ToString values.
         tmpStr = WorkersTransactionsArray(iWorkerIndex).last_finger_index.ToString
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_LAST_FINGER_INDEX) = tmpStr
         tmpStr = WorkersTransactionsArray(iWorkerIndex).worker_file_index.ToString
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_FILE_INDEX) = tmpStr

         '' get last time
         year = Val("20" & Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 5, 2))
         ' Val returns 0 for empty or non-numeric text, so a missing date string yields zeros
         ' here.
         month = Val(Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 3, 2))
         day = Val(Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 1, 2))
         ' Zero or negative parts are raised to 1 before the DateTime constructor is called.
         If month <= 0 Then month = 1
         If day <= 0 Then day = 1

         myDateTime = New DateTime(year, month, day)

         ' The shown time comes straight from the raw string, split into six 2-character groups
         ' joined with "/", " " and ":". For example, "150324081530" becomes "15/03/24 08:15:30".
         ' An empty string still gives the separators "// ::".
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_LAST_ENTRY_EXIT_TIME) = _
           Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 1, 2) & _
           "/" & Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 3, 2) & _
           "/" & Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 5, 2) & _
           " " & Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 7, 2) & _
           ":" & Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 9, 2) & _
           ":" & Mid(WorkersTransactionsArray(iWorkerIndex).last_entry_exit_date_time, 11, 2)

         ' Rewrites the finger column with the same value as above, using CType instead of
         ' ToString.
         AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_LAST_FINGER_INDEX) = _
          CType(WorkersTransactionsArray(iWorkerIndex).last_finger_index, String)

         ' Rows whose last event was an entry get the entry text on green with white letters.
         If WorkersTransactionsArray(iWorkerIndex).b_last_was_entry Then
            AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_LAST_DIR) = MSG_HEB_COL_IRUA_ENTRY
            ' CellBackColor and CellForeColor act on the grid's current cell, so Col and Row must
            ' be set first or another cell would be coloured.
            AxMSFlexGrid1.Col = COL_LAST_DIR
            AxMSFlexGrid1.Row = iWorkerIndex + 1
            AxMSFlexGrid1.CellBackColor = System.Drawing.Color.Green
            AxMSFlexGrid1.CellForeColor = Color.White

         ElseIf AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_CARD_1) <> "" Then
            AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_LAST_DIR) = MSG_HEB_COL_IRUA_EXIT
            AxMSFlexGrid1.Col = COL_LAST_DIR
            AxMSFlexGrid1.Row = iWorkerIndex + 1
            ' An empty date string gives "// ::", which is 5 characters long, so the cell stays
            ' white on black. A full 12-digit string gives 17 characters and turns red. More than
            ' 8 means at least 4 date characters were present.
            If Len(AxMSFlexGrid1.TextMatrix(iWorkerIndex + 1, COL_LAST_ENTRY_EXIT_TIME)) > 8 Then
               AxMSFlexGrid1.CellBackColor = System.Drawing.Color.Red
               AxMSFlexGrid1.CellForeColor = Color.White
            Else
               AxMSFlexGrid1.CellBackColor = System.Drawing.Color.White
               AxMSFlexGrid1.CellForeColor = Color.Black
            End If
         End If

      Next

      ' Reached only if no worker row throws, since nothing here catches errors.
      WriteToLogFile1("end StatusDlg:FillStatusForm")

      ' Lowered only after all 50 rows are written.
      f_in_fill = False


   End Sub


   ''' <summary>
   ''' Hide keeps the form instance and its grid alive, so it can be shown again. New data appears
   ''' only after FillStatusForm runs again.
   ''' </summary>
   Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
      Me.Hide()
   End Sub

   Private Sub AxMSFlexGrid1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AxMSFlexGrid1.Enter

   End Sub

   ''' <summary>
   ''' Only clears the status strip text. The button is created with Visible set to False, so this
   ''' runs only if it is shown elsewhere.
   ''' </summary>
   Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
      ToolStripStatusLabel1.Text = ""
   End Sub
End Class
