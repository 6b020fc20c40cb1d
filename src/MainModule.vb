''' <summary>
''' Holds the program's shared connection state and small helpers for forms. StartSystem reads one
''' connection string each from DB.ini and DB2.ini beside the executable. If the first names an
''' existing file, it builds and opens the shared db connection, then returns an error code. The
''' combo loaders bind a DataTable to a ComboBox, and two of them first insert a placeholder row
''' with value 0. makeDBdate and makeAPPdate convert between "yyyy-MM-dd" and "yyyyMMdd" text.
''' </summary>
Module MainModule
    Public OleDbString As String
    Public db As DBConnection
    Public User As DataRow = Nothing

    Public g_intUserLevel As Integer

    Public Function StartSystem() As Integer

        Dim intError As Integer = 0

        ' Only the first line of each file is read, and a missing file makes the StreamReader
        ' throw.
        Dim sr As New System.IO.StreamReader(Application.StartupPath & "\DB.ini")
        Dim strDBstring As String = sr.ReadLine
        sr.Close()

        Dim sr2 As New System.IO.StreamReader(Application.StartupPath & "\DB2.ini")
        Dim strSaleEntryString As String = sr2.ReadLine
        sr2.Close()

        g_intUserLevel = 0

        ' Returns 2 when DB.ini's path does not exist, 1 when connState is not Open after Connect,
        ' otherwise 0.
        If System.IO.File.Exists(strDBstring) = True Then
            db = New DBConnection(strDBstring, strSaleEntryString)
            db.Connect()
            If db.connState <> ConnectionState.Open Then intError = 1
        Else
            intError = 2
        End If

        Return intError
    End Function


    Public Function Nz(ByVal obj As Object, ByVal strReturn As String) As String
        If IsNothing(obj) Then Return strReturn
        If IsDBNull(obj) Then Return strReturn

        Return obj.ToString
    End Function

    Public Function StripNonDigits(ByVal Text As String) As String
        Dim SB As New System.Text.StringBuilder(Text.Length)
        Dim c As Char

        For Each c In Text
            ' Keeps digits and every dot, so "$1,234.50" becomes "1234.50" and "1.2.3" stays
            ' "1.2.3".
            If Char.IsDigit(c) Or c = "."c Then SB.Append(c)
        Next

        ' Input with no digits or dots yields "0" instead of an empty string.
        If SB.Length = 0 Then SB.Append("0")
        Return SB.ToString()
    End Function

    Public Sub loadCombo(ByVal cmb As ComboBox, ByVal dt As DataTable, ByVal strDescription As String, ByVal valueField As String, ByVal displayField As String)

        Dim rowDefault As DataRow
        rowDefault = dt.NewRow()
        rowDefault(valueField) = 0
        Dim strWord As String = Left(strDescription, 1)
        ' Only a lowercase vowel picks "an": "item" gives "Select an item", but "Item" gives
        ' "Select a Item".
        If strWord = "a" Or strWord = "e" Or strWord = "i" Or strWord = "o" Or strWord = "u" Then
            rowDefault(displayField) = "Select an " & strDescription
        Else
            rowDefault(displayField) = "Select a " & strDescription
        End If

        ' Index 0 makes the placeholder the first entry, and its value 0 must fit the valueField
        ' column.
        dt.Rows.InsertAt(rowDefault, 0)
        cmb.DisplayMember = displayField
        cmb.ValueMember = valueField
        cmb.DataSource = dt
        dt = Nothing

    End Sub

    Public Sub setCombo(ByVal cmb As ComboBox, ByVal strValue As String)
        Dim i As Integer = 0

        For i = i To cmb.Items.Count - 1
            ' Compares the first column of each bound row, which need not be the ValueMember
            ' column.
            If CStr(cmb.Items(i).Item(0)) = strValue Then
                cmb.SelectedIndex = i
                Exit For
            End If
        Next


        ' When no row matched, the loop ends with i equal to Count, so the selection is cleared;
        ' an empty combo is also cleared.
        If i > cmb.Items.Count - 1 Then
            cmb.SelectedIndex = -1
        End If

    End Sub

    Public Sub loadConsoleCombo(ByVal cmb As ComboBox, ByVal dt As DataTable, ByVal strDescription As String, ByVal valueField As String, ByVal displayField As String)

        Dim rowDefault As DataRow
        rowDefault = dt.NewRow()
        rowDefault(valueField) = 0
        rowDefault(displayField) = "All " & strDescription

        dt.Rows.InsertAt(rowDefault, 0)
        cmb.DisplayMember = displayField
        cmb.ValueMember = valueField
        cmb.DataSource = dt
        dt = Nothing

    End Sub

    Public Sub loadComboWithoutDesc(ByVal cmb As ComboBox, ByVal dt As DataTable, ByVal strDescription As String, ByVal valueField As String, ByVal displayField As String)

        cmb.DisplayMember = displayField
        cmb.ValueMember = valueField
        cmb.DataSource = dt
        dt = Nothing

    End Sub

    Public Function makeDBdate(ByVal strDate As String) As String
        Dim strEffDate As String
        ' Takes characters 1-4, 6-7 and the last two, so "yyyy-MM-dd" becomes "yyyyMMdd".
        strEffDate = Left(strDate, 4) & Mid(strDate, 6, 2) & Right(strDate, 2)
        Return strEffDate
    End Function
    Public Function makeAPPdate(ByVal strDate As String) As String
        ' Empty input gives today's date with month and day padded to two digits.
        If Len(strDate) = 0 Then Return Year(Now) & "-" & CStr(Month(Now)).PadLeft(2, "0"c) & "-" & CStr(DateAndTime.Day(Now)).PadLeft(2, "0"c)

        ' Expects eight characters, reading the month from positions 5-6 and the day from the last
        ' two.
        Return Left(strDate, 4) & "-" & Mid(strDate, 5, 2) & "-" & Right(strDate, 2)
    End Function

End Module
