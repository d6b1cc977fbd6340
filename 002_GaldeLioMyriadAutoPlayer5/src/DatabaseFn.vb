#Region "Option Statements"

Option Explicit On

#End Region

#Region "Imports Statements"

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports GaldeLio.Common5.MessageBoxFn
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports System.Transactions
Imports System.Diagnostics

#End Region

''' <summary>
''' Settings live one row per Item, as text, in SettingsV5 or the legacy Settings table. A setting
''' at its default has no row, and every reader here falls back to the caller's default when the row
''' is missing.
''' </summary>
Module DatabaseFn

#Region "Constants"
    ''' <summary>
    ''' The interval to check for cancellations
    ''' </summary>
    Private Const RETRY_INTERVAL_MS As Integer = 250

#End Region

#Region "Database Access"

    ''' <summary>
    ''' Returns a single item from a DBReader
    ''' </summary>
    ''' <param name="reader">The DBReader to read from</param>
    ''' <param name="colField">The field name to read</param>
    ''' <param name="defaultValue">The default value to use if the field is not present, null or not set</param> 
    ''' <returns>The value read or the default value if not found, null or not set</returns>
    Friend Function SafeItem(ByVal reader As SqlDataReader, ByVal colField As String, ByVal defaultValue As Object) As Object
        ' Any failure gives defaultValue, including an unknown column name or a closed reader. A
        ' caller therefore cannot tell a missing column from a NULL one.
        Try
            'read the value
            Dim readValue = reader.Item(colField)
            If readValue IsNot DBNull.Value Then
                'Good, return it
                Return readValue
            Else
                'Its not a good value, so return the default
                Return defaultValue
            End If
        Catch ex As Exception
            'There's an exception, probably because the column or reader isn't actually available, or 
            'it has a bad value in it - return the default value
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns a single item from a DBReader
    ''' </summary>
    ''' <param name="reader">The DBReader to read from</param>
    ''' <param name="colField">The field name to read</param>
    ''' <param name="defaultValue">The default value to use if the field is not present, null or not set</param> 
    ''' <returns>The value read or the default value if not found, null or not set</returns>
    Friend Function SafeItem(ByVal reader As DbDataReader, ByVal colField As String, ByVal defaultValue As String) As String
        ' The value goes through CStr, so a number or date column comes back as its text in the
        ' current culture.
        Try
            'read the value
            Dim readValue = reader.Item(colField)
            If readValue IsNot DBNull.Value Then
                'Good, return it
                Return CStr(readValue)
            Else
                'Its not a good value, so return the default
                Return defaultValue
            End If
        Catch ex As Exception
            'There's an exception, probably because the column or reader isn't actually available, or 
            'it has a bad value in it - return the default value
            Return defaultValue
        End Try
    End Function


    ''' <summary>
    ''' Returns a single item from a DataReader
    ''' </summary>
    ''' <param name="reader">The DBReader to read from</param>
    ''' <param name="colField">The field name to read</param>
    ''' <param name="defaultValue">The default value to use if the field is not present, null or not set</param> 
    ''' <returns>The value read or the default value if not found, null or not set</returns>
    Friend Function SafeItem(Of T As Structure)(ByVal reader As DbDataReader, ByVal colField As String, ByVal defaultValue As T) As T
        ' Same contract as the other overloads: DBNull, a missing column, or a value that cannot
        ' become T all give defaultValue, and nothing is thrown.
        Try
            'read the value
            Dim readValue = reader.Item(colField)
            If readValue IsNot DBNull.Value Then
                'Good, return it
                If GetType(T).IsEnum Then
                    'Special manipulation for enumerated types
                    Dim newEnumValue As T = Nothing
                    ' Enum.TryParse accepts a member name (case-sensitive) or a numeric string. A
                    ' number that matches no member still parses and is returned as that value.
                    Dim result = [Enum].TryParse(readValue.ToString, newEnumValue)
                    If result Then
                        'We got a valid value from the database
                        Return newEnumValue
                    Else
                        'This means that some value was read, but its not the string representation of a correct enumerated value, so provide the default value again
                        Return defaultValue
                    End If
                ElseIf GetType(T) Is GetType(TimeSpan) Then
                    'Timespans need special treatment
                    Return DirectCast(TypeDescriptor.GetConverter(GetType(T)).ConvertFromString(readValue.ToString), T)
                ElseIf GetType(T) Is GetType(Guid) Then
                    If readValue IsNot Nothing Then
                        'guids need special treatment to get rid of squiggly parentheses
                        Dim rvFixed = readValue.ToString
                        ' With both braces removed, text stored with or without braces converts
                        ' the same way. Text the Guid converter rejects ends in the catch and
                        ' returns the default.
                        rvFixed = rvFixed.Replace("{", "")
                        rvFixed = rvFixed.Replace("}", "")
                        Return CType(TypeDescriptor.GetConverter(GetType(T)).ConvertFromString(rvFixed), T)
                    Else
                        Return defaultValue
                    End If
                Else
                    'Standard type
                    Return CType(readValue, T)
                End If
            Else
                'Its not a good value, so return the default
                Return defaultValue
            End If
        Catch ex As Exception
            'There's an exception, probably because the column or reader isn't actually available, or 
            'it has a bad value in it - return the default value
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns a single item from a DBReader
    ''' </summary>
    ''' <param name="reader">The DBReader to read from</param>
    ''' <param name="colField">The field name to read</param>
    ''' <param name="defaultValue">The default value to use if the column field is not present, null or not set</param> 
    ''' <returns>The value read or the default value if not found, null or not set</returns>
    Friend Function SafeItem(ByVal reader As SqlDataReader, ByVal colField As Integer, ByVal defaultValue As Object) As Object
        'read the value
        Dim readValue = reader.Item(colField)
        ' The read above has no exception handler. An out-of-range index or a closed reader throws
        ' to the caller instead of giving the default.
        If readValue IsNot DBNull.Value Then
            'Good, return it
            Return readValue
        Else
            'Its not a good value, so return the default
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Returns a single item from a DBReader
    ''' </summary>
    ''' <param name="reader">The DBReader to read from</param>
    ''' <param name="colField">The field name to read</param>
    ''' <param name="defaultValue">The default value to use if the field is not present, null or not set</param> 
    ''' <returns>The value read or the default value if not found, null or not set</returns>
    Friend Function SafeItem(ByVal reader As OleDbDataReader, ByVal colField As String, ByVal defaultValue As Object) As Object
        Try
            'read the value
            Dim readValue = reader.Item(colField)
            If readValue IsNot DBNull.Value Then
                'Good, return it
                Return readValue
            Else
                'Its not a good value, so return the default
                Return defaultValue
            End If
        Catch ex As Exception
            'There's an exception, probably because the column or reader isn't actually available, or 
            'it has a bad value in it - return the default value
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns a single item from a DataRow
    ''' </summary>
    ''' <param name="dataRow">The DataRow to read from</param>
    ''' <param name="colField">The field name to read</param>
    ''' <param name="defaultValue">The default value to use if the field is not present, null or not set</param> 
    ''' <returns>The value read or the default value if not found, null or not set</returns>
    Friend Function SafeItem(ByVal dataRow As DataRow, ByVal colField As String, ByVal defaultValue As Object) As Object
        'read the value
        Dim readValue = dataRow.Item(colField)
        ' dataRow.Item above throws for an unknown column name. The DataTable readers below call
        ' this inside their own Try.
        If readValue IsNot DBNull.Value Then
            'Good, return it
            Return readValue
        Else
            'Its not a good value, so return the default
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Santises a connection string - that is it removes provider details
    ''' </summary>
    ''' <param name="connectionString">a connection string to reformat</param>
    ''' <returns>A sanitised version of the connection string</returns>
    Friend Function SanitiseConnectionString(connectionString As String) As String
        'if no connection string has been sent to this function...
        If String.IsNullOrWhiteSpace(connectionString) Then
            ' Null, empty and whitespace input all give an empty string, never Nothing.
            Return ""
        End If

        'Split the coonection string down to individual components
        Dim scsa As String() = connectionString.Split(";"c)

        'Strip away any unwanted bits
        Dim scs As String = ""
        ' Parts are matched by prefix, ignoring case, so any key beginning with these words is
        ' dropped. Every kept part ends with ";", and empty parts from ";;" are skipped. Example:
        ' "Provider=P;Data Source=S;Initial Catalog=D" gives "Data Source=S;".
        For i = 0 To scsa.Count - 1
            If scsa(i) <> "" AndAlso
                (
                Not scsa(i).StartsWith("Provider", StringComparison.OrdinalIgnoreCase) AndAlso
                Not scsa(i).StartsWith("DataTypeCompatibility", StringComparison.OrdinalIgnoreCase) AndAlso
                Not scsa(i).StartsWith("Initial Catalog", StringComparison.OrdinalIgnoreCase)
                ) Then
                'Don't copy blank strings
                scs += scsa(i) & ";"
            End If
        Next

        Return scs
    End Function

    ''' <summary>
    ''' Returns a connection string without its password, so that it can be logged
    ''' </summary>
    ''' <param name="connectionString">a connection string to reformat</param>
    ''' <returns>The connection string without a password</returns>
    Private Function HidePassword(connectionString As String) As String
        ' A string the builder cannot parse returns "", so the raw text, password included, never
        ' reaches the log from here.
        Try
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            builder.Remove("Password")
            Return builder.ConnectionString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Shorthand that reads the "Value" column.
    ''' </summary>
    Public Function ReadSettingFromDataTable(Of T As Structure)(dataTable As DataTable, itemName As String, defaultValue As T) As T
        'Call the fully qualified function
        Return ReadSettingFromDataTable(dataTable, itemName, defaultValue, "Value")
    End Function

    ''' <summary>
    ''' A null table, a blank item name, no matching row, or a value that cannot become T all return
    ''' defaultValue. Nothing is thrown.
    ''' </summary>
    Public Function ReadSettingFromDataTable(Of T As Structure)(dataTable As DataTable, itemName As String, defaultValue As T, fieldName As String) As T
        'Early exit
        If dataTable Is Nothing Then Return defaultValue
        If String.IsNullOrWhiteSpace(itemName) Then Return defaultValue

        Try
            ' Only the first matching row is used. The item name goes inside the filter's quotes
            ' as it stands, so a name containing an apostrophe makes the expression fail, and the
            ' catch returns the default.
            Dim dvTable As DataRow() = dataTable.Select(String.Format("[Item]='{0}'", itemName))
            If dvTable Is Nothing OrElse dvTable.Count = 0 Then Return defaultValue
            'Now read the value...
            If GetType(T).IsEnum Then
                'Special manipulation for enumerated types
                Dim newEnumValue As T = Nothing
                ' A NULL field makes SafeItem hand back defaultValue itself. Its text then parses
                ' back to the same value.
                Dim result = [Enum].TryParse(CStr(DatabaseFn.SafeItem(dvTable(0), fieldName, defaultValue)), newEnumValue)
                If result Then
                    'We got a valid value from the database
                    Return newEnumValue
                Else
                    'This means that some value was read, but its not the string representation of a correct enumerated value, so provide the default value again
                    Return defaultValue
                End If
            ElseIf GetType(T) Is GetType(TimeSpan) Then
                'Timespans need special treatment
                Return DirectCast(TypeDescriptor.GetConverter(GetType(T)).ConvertFromString(DatabaseFn.SafeItem(dvTable(0), fieldName, defaultValue)), T)
            ElseIf GetType(T) Is GetType(Guid) Then
                ' Text the Guid converter rejects ends in the catch and gives the default.
                Return CType(TypeDescriptor.GetConverter(GetType(T)).ConvertFromString(CStr(DatabaseFn.SafeItem(dvTable(0), fieldName, defaultValue))), T)
            Else
                'Standard type
                Return CType(DatabaseFn.SafeItem(dvTable(0), fieldName, defaultValue), T)
            End If
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Function ReadNumericSettingFromDataTable(dataTable As DataTable, itemName As String, defaultValue As Double) As Double
        'Call the fully qualified function
        Return ReadNumericSettingFromDataTable(dataTable, itemName, defaultValue, "Value")
    End Function

    ''' <summary>
    ''' Values are parsed with the invariant culture, so "0.5" reads as one half on every machine.
    ''' This matches how WriteNumericSettingToDatabase stores them.
    ''' </summary>
    Public Function ReadNumericSettingFromDataTable(dataTable As DataTable, itemName As String, defaultValue As Double, fieldName As String) As Double
        'Early exit
        If dataTable Is Nothing Then Return defaultValue
        If String.IsNullOrWhiteSpace(itemName) Then Return defaultValue

        Try
            Dim dvTable As DataRow() = dataTable.Select(String.Format("[Item]='{0}'", itemName))
            If dvTable Is Nothing OrElse dvTable.Count = 0 Then Return defaultValue

            'Standard type
            Return Double.Parse(CStr(DatabaseFn.SafeItem(dvTable(0), fieldName, defaultValue)), System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Function ReadSettingFromDataTable(dataTable As DataTable, itemName As String, defaultValue As String) As String
        Return ReadSettingFromDataTable(dataTable, itemName, defaultValue, "Value")
    End Function

    ''' <summary>
    ''' The return rules differ from the generic overload. A null table, an empty item name or any
    ''' error gives "", while a missing row gives defaultValue.
    ''' </summary>
    Public Function ReadSettingFromDataTable(dataTable As DataTable, itemName As String, defaultValue As String, fieldName As String) As String
        'Early exit
        If dataTable Is Nothing Then Return ""
        If itemName = "" Then Return ""

        Try
            Dim dvTable As DataRow() = dataTable.Select(String.Format("[Item]='{0}'", itemName))
            If dvTable Is Nothing OrElse dvTable.Count = 0 Then Return defaultValue
            'Now read the value...
            Return DatabaseFn.SafeItem(dvTable(0), fieldName, defaultValue)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Read in a string setting from the database
    ''' </summary>
    ''' <param name="connection">The database connection to read the value from</param>
    ''' <param name="itemName">The name of the setting to read in</param>
    ''' <param name="defaultValue">The default value to use if the value is not present</param> 
    ''' <param name="useLegacySettings">If set, indicates that the settings should be read from the 'Settings' table,
    ''' otherwise it is read from the 'SettingsV5' table. This property defaults to False</param>
    ''' <returns>returns the read value from the database</returns>
    Public Function ReadSettingFromDatabase(Of T As Structure)(connection As SqlConnection, itemName As String, defaultValue As T, Optional ByVal useLegacySettings As Boolean = False) As T
        'Early exit
        If connection Is Nothing Then Return defaultValue
        If itemName = "" Then Return defaultValue
        ' The table name comes only from the two literals below, and the item name travels as a
        ' parameter. ExecuteScalar returns Nothing when no row matches and DBNull when the row
        ' holds NULL. In the DBNull case the conversion fails, and the catch returns the default.
        Try
            'create the command
            Using command As New SqlCommand(String.Format("SELECT [Value] FROM [{0}] WHERE [Item]=@Item", If(useLegacySettings, "Settings", "SettingsV5")), connection)
                'set the parameters
                command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                'Return the value read
                If GetType(T).IsEnum Then
                    'We don't return default values of enumerated types, 
                    'Read in the string value first
                    Dim readResult = command.ExecuteScalar
                    'Its not valid, so return the default
                    If readResult Is Nothing Then Return defaultValue
                    ' WriteSettingToDatabase stores an enum through ToString, that is, as its
                    ' member name, which TryParse reads back.
                    Dim newEnumValue As T = Nothing
                    'Attempt to parse the string as a setting
                    Dim result = [Enum].TryParse(CStr(readResult), newEnumValue)
                    If result Then
                        'We got a valid value from the database
                        Return newEnumValue
                    Else
                        'This means that some value was read, but its not the string representation of a correct enumerated value, so provide the default value again
                        Return defaultValue
                    End If

                ElseIf GetType(T) Is GetType(TimeSpan) Then
                    'Timespans need special treatment
                    Dim readResult = command.ExecuteScalar()
                    'Its not valid, so return the default
                    If readResult Is Nothing Then Return defaultValue
                    'Danger Warning here, Will Robinson... Will need a ConvertTo to change back later
                    Return DirectCast(TypeDescriptor.GetConverter(GetType(T)).ConvertFromString(CStr(readResult)), T)
                Else
                    'Standard type
                    Dim readResult = command.ExecuteScalar
                    'In the standard case, test for null and return the default value
                    If readResult Is Nothing Then Return defaultValue
                    ' CType converts the stored text to T in the current culture. A failure falls
                    ' to the catch and returns the default.
                    Return CType(readResult, T)
                End If
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Read in a string setting from the database
    ''' </summary>
    ''' <param name="connection">The database connection to read the value from</param>
    ''' <param name="itemName">The name of the setting to read in</param>
    ''' <param name="defaultValue">The default value to use if the value is not present</param> 
    ''' <param name="useLegacySettings">If set, indicates that the settings should be read from the 'Settings' table,
    ''' otherwise it is read from the 'SettingsV5' table. This property defaults to False</param>
    ''' <returns>returns the read value from the database</returns>
    Public Function ReadSettingFromDatabase(connection As SqlConnection, itemName As String, defaultValue As String, Optional ByVal useLegacySettings As Boolean = False) As String
        'Early exit
        If connection Is Nothing Then Return ""
        If itemName = "" Then Return ""

        ' A NULL Value makes CStr throw on DBNull, so that case returns "" from the catch. Only a
        ' missing row returns defaultValue.
        Try
            'create the command
            Using command As New SqlCommand(String.Format("SELECT [Value] FROM [{0}] WHERE [Item]=@Item", If(useLegacySettings, "Settings", "SettingsV5")), connection)
                'set the parameters
                command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                'Return the value read

                Dim readResult = CStr(command.ExecuteScalar)
                'In the standard case (a string), test for null and return the default value
                If readResult Is Nothing Then Return defaultValue
                Return readResult
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadNumericSettingFromDatabase(connection As SqlConnection, itemName As String, defaultValue As Double, Optional ByVal useLegacySettings As Boolean = False) As Double
        'Early exit
        If connection Is Nothing Then Return defaultValue
        If itemName = "" Then Return defaultValue

        Try
            'create the command
            Using command As New SqlCommand(String.Format("SELECT [Value] FROM [{0}] WHERE [Item]=@Item", If(useLegacySettings, "Settings", "SettingsV5")), connection)
                'set the parameters
                command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                'Return the value read
                Dim readResult = CStr(command.ExecuteScalar)
                'In the standard case (a string), test for null and return the default value
                If readResult Is Nothing Then Return defaultValue
                ' Parsed with the invariant culture to match the text written by
                ' WriteNumericSettingToDatabase.
                Return Double.Parse(readResult, System.Globalization.CultureInfo.InvariantCulture)
            End Using
        Catch ex As Exception
            ' A NULL Value (CStr throws on DBNull), text that is not a number or a database error.
            Return defaultValue
        End Try
    End Function

#End Region

#Region "ReadWrite to Database"

    ''' <summary>
    ''' Writes a setting to the Database
    ''' </summary>
    ''' <param name="connection">The previously created database connection</param>
    ''' <param name="itemName">The name of the setting to write</param>
    ''' <param name="itemValue">The value to write</param>
    ''' <param name="defaultValue">The default value that will be used if the value is not present. If the value being written is set to its default, then the setting is removed from the database as it is no longer required</param>
    ''' <returns>True if successful, False it not</returns>
    Friend Function WriteSettingToDatabase(Of T As Structure)(connection As SqlConnection, itemName As String, itemValue As T, defaultValue As T, Optional silentMode As Boolean = False) As Boolean
        '---------------------------------------------------------------------------
        ' INPUT     : connection    - the through which to write the value
        '             itemName      - the name of the setting to be changed
        '             itemValue     - the value to be changed
        '             defaultValue  - the default value that will be used by the software
        '             silentMode    - does not warn the user of any database issues; defaults to false.
        '
        ' CREATED   : Feb'10
        '----------------------------------------------------------------------------*/
        ___BRDebug.EnterMethod($"Itemname:'{itemName}',ItemValue:'{itemValue}',Default:'{defaultValue}'")
        'Early exit
        If connection Is Nothing Then
            ___BRDebug.ExitMethod("No Connection Specified")
            Return False
        End If

        If itemName = "" Then
            ___BRDebug.ExitMethod("No ItemName Specified")
            Return False
        End If

        'If the value being set is the same as the default, then simply remove it (we don't need to have any of the standard settings in there)
        If itemValue.Equals(defaultValue) Then
            ' Storing a default deletes its row, so absence always means default. True is returned
            ' even when no row existed. A failed delete is always reported in silent mode,
            ' whatever silentMode says.
            ___BRDebug.Append("Set to Default, so removing value")
            Using command As SqlCommand = New SqlCommand("DELETE FROM [SettingsV5] WHERE [Item]=@Item", connection)
                command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                'remove the entry from the database
                Try
                    command.ExecuteNonQuery()
                    ___BRDebug.ExitMethod("Success")
                    Return True
                Catch ex As Exception
                    ___BRDebug.ReportError($"failed to remove setting {itemName} from database", ex, True)
                    ___BRDebug.ExitMethod("Failed to remove default")
                    Return False
                End Try
            End Using
        End If

        ' Item is the primary key of SettingsV5, so the UPDATE touches at most one row. Zero
        ' affected rows means the setting had no row and needs an INSERT. itemValue.ToString uses
        ' the current culture: an enum is stored by name, and a TimeSpan of 90 seconds as
        ' "00:01:30".
        Using command As SqlCommand = New SqlCommand("UPDATE [SettingsV5] SET [Value]=@Value WHERE [Item]=@Item", connection)
            command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
            command.Parameters.Add("@Value", SqlDbType.NVarChar).Value = itemValue.ToString

            Try
                If command.ExecuteNonQuery = 0 Then
                    ___BRDebug.Append("No UPDATE, so INSERTing")
                    ' If another connection inserts the same Item in between, the primary key
                    ' rejects this INSERT and the catch returns False.
                    Using insertCmd As New SqlCommand("INSERT INTO [SettingsV5] ([Item],[Value]) VALUES(@Item,@value)", connection)
                        insertCmd.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                        insertCmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = itemValue.ToString
                        ___BRDebug.Append(CStr(insertCmd.ExecuteNonQuery()) & " INSERTed") 'inserted, not updated
                    End Using
                Else
                    'Updated, not inserted
                    ___BRDebug.Append("Value UPDATEd")
                End If
                ___BRDebug.ExitMethod()
                Return True
            Catch ex As Exception
                ___BRDebug.ReportError($"writing a setting to the Database '{itemName}'", ex, silentMode)
                ___BRDebug.ExitMethod("failed to write setting")
                Return False
            End Try
        End Using


    End Function


    Friend Function WriteSettingToDatabase(connection As SqlConnection, itemName As String, itemValue As String, defaultValue As String, Optional silentMode As Boolean = False) As Boolean
        '---------------------------------------------------------------------------
        ' INPUT     : connection    - the through which to write the value
        '             itemName      - the name of the setting to be changed
        '             itemValue     - the value to be changed
        '             defaultValue  - the default value that will be used by the software
        '             silentMode    - does not warn the user of any database issues; defaults to false.
        '
        ' CREATED   : Feb'10
        '----------------------------------------------------------------------------*/
        ___BRDebug.EnterMethod($"Itemname:'{itemName}',ItemValue:'{itemValue}',Default:'{defaultValue}'")
        'Early exit
        If connection Is Nothing Then
            ___BRDebug.ExitMethod("No Connection Specified")
            Return False
        End If

        If itemName = "" Then
            ___BRDebug.ExitMethod("No ItemName Specified")
            Return False
        End If

        'If the value being set is the same as the default, then simply remove it (we don't need to have any of the standard settings in there)
        If itemValue = defaultValue Then
            ' VB "=" treats Nothing and "" as equal and compares case-sensitively. So when the
            ' default is "", writing either one removes the row.
            ___BRDebug.Append("Set to Default, so removing value")
            Using command As SqlCommand = New SqlCommand("DELETE FROM [SettingsV5] WHERE [Item]=@Item", connection)
                command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                'remove the entry from the database
                Try
                    command.ExecuteNonQuery()
                    ___BRDebug.ExitMethod("Success")
                    Return True
                Catch ex As Exception
                    ___BRDebug.ReportError($"failed to remove setting {itemName} from database", ex, True)
                    ___BRDebug.ExitMethod("Failed to remove default")
                    Return False
                End Try
            End Using
        End If

        Using command As SqlCommand = New SqlCommand("UPDATE [SettingsV5] SET [Value]=@Value WHERE [Item]=@Item", connection)
            command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
            command.Parameters.Add("@Value", SqlDbType.NVarChar).Value = itemValue

            Try
                If command.ExecuteNonQuery = 0 Then
                    ___BRDebug.Append("No UPDATE, so INSERTing")
                    Using insertCmd As New SqlCommand("INSERT INTO [SettingsV5] ([Item],[Value]) VALUES(@Item,@value)", connection)
                        insertCmd.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                        insertCmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = itemValue
                        ___BRDebug.Append(CStr(insertCmd.ExecuteNonQuery()) & " INSERTed") 'inserted, not updated
                    End Using
                Else
                    'Updated, not inserted
                    ___BRDebug.Append("Value UPDATEd")
                End If
                ___BRDebug.ExitMethod()
                Return True
            Catch ex As Exception
                ___BRDebug.ReportError($"writing a setting to the Database '{itemName}'", ex, silentMode)
                ___BRDebug.ExitMethod("failed to write setting")
                Return False
            End Try
        End Using


    End Function

    Friend Function WriteNumericSettingToDatabase(connection As SqlConnection, itemName As String, itemValue As Double, defaultValue As Double, Optional silentMode As Boolean = False) As Boolean
        '---------------------------------------------------------------------------
        ' INPUT     : connection    - the through which to write the value
        '             itemName      - the name of the setting to be changed
        '             itemValue     - the value to be changed
        '             defaultValue  - the default value that will be used by the software
        '             silentMode    - does not warn the user of any database issues; defaults to false.
        '
        ' CREATED   : Feb'10
        '----------------------------------------------------------------------------*/
        ___BRDebug.EnterMethod($"Itemname:'{itemName}',ItemValue:'{itemValue}',Default:'{defaultValue}'")
        'Early exit
        If connection Is Nothing Then
            ___BRDebug.ExitMethod("No Connection Specified")
            Return False
        End If

        If itemName = "" Then
            ___BRDebug.ExitMethod("No ItemName Specified")
            Return False
        End If

        'If the value being set is the same as the default, then simply remove it (we don't need to have any of the standard settings in there)
        If itemValue.Equals(defaultValue) Then
            ' Equals compares the doubles exactly. For example, 0.1 + 0.2 against a default of 0.3
            ' is not equal, so a row is written.
            ___BRDebug.Append("Set to Default, so removing value")
            Using command As SqlCommand = New SqlCommand("DELETE FROM [SettingsV5] WHERE [Item]=@Item", connection)
                command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                'remove the entry from the database
                Try
                    command.ExecuteNonQuery()
                    ___BRDebug.ExitMethod("Success")
                    Return True
                Catch ex As Exception
                    ___BRDebug.ReportError($"failed to remove setting {itemName} from database", ex, True)
                    ___BRDebug.ExitMethod("Failed to remove default")
                    Return False
                End Try
            End Using
        End If

        Using command As SqlCommand = New SqlCommand("UPDATE [SettingsV5] SET [Value]=@Value WHERE [Item]=@Item", connection)
            command.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
            ' The invariant culture keeps the decimal point a dot. For example, 2.5 is stored as
            ' "2.5" even where the current culture writes "2,5", and the readers parse it back the
            ' same way.
            command.Parameters.Add("@Value", SqlDbType.NVarChar).Value = itemValue.ToString(System.Globalization.CultureInfo.InvariantCulture)

            Try
                If command.ExecuteNonQuery = 0 Then
                    ___BRDebug.Append("No UPDATE, so INSERTing")
                    Using insertCmd As New SqlCommand("INSERT INTO [SettingsV5] ([Item],[Value]) VALUES(@Item,@value)", connection)
                        insertCmd.Parameters.Add("@Item", SqlDbType.NVarChar).Value = itemName
                        insertCmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = itemValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        ___BRDebug.Append(CStr(insertCmd.ExecuteNonQuery()) & " INSERTed") 'inserted, not updated
                    End Using
                Else
                    'Updated, not inserted
                    ___BRDebug.Append("Value UPDATEd")
                End If
                ___BRDebug.ExitMethod()
                Return True
            Catch ex As Exception
                ___BRDebug.ReportError($"writing a setting to the Database '{itemName}'", ex, silentMode)
                ___BRDebug.ExitMethod("failed to write setting")
                Return False
            End Try
        End Using


    End Function


#End Region

#Region "General Database Utility Functions"


    Friend Function CheckDatabaseExists(ByVal serverConnectionString As String, databaseName As String, silentMode As Boolean) As Boolean
        '---------------------------------------------------------------------------
        ' CHECKS TO SEE IF A DATABASE EXISTS ON A SERVER
        '
        ' INPUT     : serverConnectionString - the connection to check through (note, we just get the server information, not the database
        '             silentMode - blocks any user warning messages 
        '
        ' RETURNS   : true if the database exists, false if otherwise or a database error occured
        '
        ' CREATED   : Mar'13
        '----------------------------------------------------------------------------*/
        ___BRDebug.EnterMethod($"ConnectionString:'{HidePassword(serverConnectionString)}', DatabaseName='{databaseName}'")
        ' The catalog is appended last. In a connection string a later keyword overrides an
        ' earlier one, so any catalog already in serverConnectionString is replaced by master.
        Dim checkConnection As String = serverConnectionString & ";Initial Catalog=master"

        ' sysdatabases lists every database on the server. COUNT is 0 or 1 for a given name, and
        ' an empty or unknown name gives 0.
        Dim sql As String = "SELECT COUNT(dbid) FROM MASTER.DBO.SYSDATABASES WHERE [Name]=@DatabaseName"
        Dim found As Boolean = False
        'change the cursor icon
        Dim waitCursor As GaldeLio.Common5.WaitCursor = Nothing
        ' The wait cursor exists only in interactive mode. It is disposed on both the success path
        ' and the failure path.
        If Not silentMode Then
            waitCursor = New GaldeLio.Common5.WaitCursor
        End If
        Try
            'Open the database through a connection
            Using cn As New SqlConnection(checkConnection)
                cn.Open()
                'Create the command
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@DatabaseName", SqlDbType.NVarChar).Value = databaseName
                    'Execute the command
                    'Return true if the database was counted
                    found = cmd.ExecuteScalar > 0
                End Using
            End Using
            ___BRDebug.ExitMethod("Result:" & CStr(found))
            If waitCursor IsNot Nothing Then
                waitCursor.Dispose()
                waitCursor = Nothing
            End If
            Return found
        Catch ex As Exception
            'an error has occured (or something has gone badly wrong)
            If waitCursor IsNot Nothing Then waitCursor.DisableCursorOverride = True
            ___BRDebug.ReportError($"checking to see of the database '{databaseName}' exists via connection '{HidePassword(serverConnectionString)}'", ex, silentMode)
            ___BRDebug.ExitMethod("Failed")
            If waitCursor IsNot Nothing Then waitCursor.Dispose()
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Matches by name only, across all schemas, and counts user tables only (TYPE = 'U'). Pass the
    ''' transaction when the connection has one pending, because SqlCommand will not run on such a
    ''' connection without it. Any error gives False.
    ''' </summary>
    Friend Function CheckTableExists(databaseConnection As SqlConnection, tableName As String, Optional ByVal transaction As SqlTransaction = Nothing, Optional ByVal silentMode As Boolean = False) As Boolean
        '---------------------------------------------------------------------------
        'checks whether a table exists in the current database
        '
        'INPUT      : databaseConnection    - the database to check
        '             tableName             - the name of the table to search for
        '             silentMode            - does not warn the user of any database issues; defaults to false.
        '
        'RETURNS    : true if the table exists, false otherwise or if an error has occured
        '
        'CREATED    : Feb'14
        '---------------------------------------------------------------------------
        'early exit
        If databaseConnection Is Nothing Then Return False
        If String.IsNullOrEmpty(tableName) Then Return False

        Try
            Dim sql As String = "SELECT count(name) from sys.tables WHERE NAME=@TableName AND TYPE = 'U'"
            Using cmd As New SqlCommand(sql, databaseConnection, transaction)

                'set the parameters
                cmd.Parameters.Add("@TableName", SqlDbType.NVarChar).Value = tableName
                Return cmd.ExecuteScalar > 0
            End Using
        Catch ex As Exception
            ___BRDebug.ReportError($"checking to see if the table '{tableName}' exists in the database connection {databaseConnection.ConnectionString} ", ex, silentMode)
            'Returns no information
            Return False
        End Try
    End Function

    ''' <summary>
    ''' nameLike is a LIKE pattern, so "%" and "_" are wildcards; "Log%" matches every table whose
    ''' name starts with Log. Returns an empty list when nothing matches, and Nothing for a null
    ''' connection or an error.
    ''' </summary>
    Friend Function ReadAllTables(databaseConnection As SqlConnection, nameLike As String, silentMode As Boolean) As List(Of String)
        '---------------------------------------------------------------------------
        'reads all table names from the current database
        '
        'INPUT      : databaseConnection    - the database to check
        '             nameLike              - an optional table name to be like
        '
        'RETURNS    : a list of table names
        '
        'CREATED    : Feb'14
        '---------------------------------------------------------------------------
        'early exit
        If databaseConnection Is Nothing Then Return Nothing

        Try
            Dim sql As String = "SELECT name from sys.tables WHERE TYPE = 'U'"

            ' The LIKE clause and its parameter are added together. A blank nameLike lists all
            ' user tables.
            If Not String.IsNullOrWhiteSpace(nameLike) Then
                sql &= " AND  [NAME] LIKE @nameLike"
            End If

            Using cmd As New SqlCommand(sql, databaseConnection)

                'set the parameters
                If Not String.IsNullOrWhiteSpace(nameLike) Then
                    cmd.Parameters.Add("@nameLike", SqlDbType.NVarChar).Value = nameLike
                End If

                Dim result As New List(Of String)
                Using reader As SqlDataReader = cmd.ExecuteReader()

                    ' The selected column is "name". The reader's name lookup falls back to a
                    ' case-insensitive match, so "Name" finds it.
                    While reader.Read()
                        'get the table name
                        result.Add(SafeItem(CType(reader, DbDataReader), "Name", ""))
                    End While

                End Using
                Return result
            End Using
        Catch ex As Exception
            ___BRDebug.ReportError($"reading table names {If(nameLike, "")} from the database connection {databaseConnection.ConnectionString} ", ex, silentMode)
            'Returns no information
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads a database to check if this really is an ARC Managed Database of the correct type
    ''' </summary>
    Friend Function ValidateDatabase(databaseConnection As SqlConnection, databaseType As GaldeLio.Common5.DatabaseDescription.DatabaseTypeEnum, silentMode As Boolean) As Boolean
        Return ValidateDatabase(databaseConnection, databaseType, "", silentMode)
    End Function

    ''' <summary>
    ''' Reads a database to check if this really is an ARC Managed Database of the correct type
    ''' </summary>
    Friend Function ValidateDatabase(databaseConnection As SqlConnection, databaseType As GaldeLio.Common5.DatabaseDescription.DatabaseTypeEnum, newDescription As String, silentMode As Boolean) As Boolean

        'Early Exit
        If databaseConnection Is Nothing Then
            Return False
        End If

        ' Creates DescriptionV5 and SettingsV5 when either is missing. False is returned only when
        ' creating one of them fails. Errors outside that, such as failing to start the
        ' transaction, are reported and the method still returns True.
        Dim cursor As GaldeLio.Common5.WaitCursor = Nothing
        If silentMode = False Then cursor = New GaldeLio.Common5.WaitCursor

        ' Puts the session back at ReadCommitted before the checks below.
        ResetIsolationLevel(databaseConnection)

        'Check for DESCRIPTION table information in the database
        If Not CheckTableExists(databaseConnection, "DescriptionV5", silentMode:=silentMode) Then
            'firstly, look for older style database descriptions (or any that have been saved in a "Description.xml" file.
            Dim legacyDescriptions = GaldeLio.Common5.Databases.ReadDatabaseDescriptions(databaseConnection, Nothing, silentMode:=silentMode)

            ' The legacy descriptions are read before the transaction starts, so that read runs
            ' without it.
            Try
                ' The CREATE TABLE and the rows copied into the new table share one transaction.
                ' If any insert fails, the rollback also removes the new table, and the next call
                ' starts over.
                Using myTransaction = databaseConnection.BeginTransaction
                    Try
                        'The DescriptionV5 table wasn't found, so add the necessary description information to the database
                        Dim sqlDDL As String = "CREATE TABLE [dbo].[DescriptionV5](
	                                                [Type] [int] NOT NULL,
	                                                [SubType] [int] NOT NULL,
	                                                [Description] [nvarchar](200) NOT NULL,
	                                                [Version] [real] NOT NULL,
	                                                [LastAccessedDateUtc] [datetime] NULL,
	                                                [LastAccessedSoftware] [nvarchar](200) NULL,
                                                 CONSTRAINT [PK_DescriptionV5] PRIMARY KEY CLUSTERED 
                                                (
	                                                [Type] ASC,
	                                                [SubType] ASC
                                                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                                                ) ON [PRIMARY]"
                        Using cmd As New SqlCommand(sqlDDL, databaseConnection, myTransaction)
                            cmd.ExecuteNonQuery()
                        End Using

                        ' The connection now has a pending transaction, so this check must be
                        ' enlisted in it. Legacy rows are copied only when the old Description
                        ' table exists; otherwise a single new row is written.
                        If CheckTableExists(databaseConnection, "Description", myTransaction, silentMode) Then
                            For Each dbd In legacyDescriptions
                                'write each legacy description to the database
                                Using cmd As New SqlCommand("INSERT INTO DescriptionV5 ([Type],[SubType],[Description],[Version],[LastAccessedDateUtc],[LastAccessedSoftware]) " &
                                                                         " VALUES (@Type,@SubType,@Description,@Version,@LastAccessedDateUtc,@LastAccessedSoftware)", databaseConnection, myTransaction)
                                    With cmd.Parameters
                                        'set the parameters
                                        .Add("@Type", SqlDbType.Int).Value = dbd.DatabaseType
                                        .Add("@SubType", SqlDbType.Int).Value = dbd.DatabaseSubType
                                        .Add("@Description", SqlDbType.NVarChar).Value = dbd.Description
                                        .Add("@Version", SqlDbType.Real).Value = dbd.Version
                                        'UTC datetime doesn't like datetimes before Jan 1, 1970 (it likes zeros to indicate 'never').
                                        If dbd.LastAccessedDateTime <= New Date(1970, 1, 1) Then
                                            ' A last-accessed date at or before 1 January 1970 is
                                            ' replaced by the current UTC time, so the column
                                            ' never receives such dates.
                                            dbd.LastAccessedDateTime = Date.UtcNow
                                        End If
                                        ' ToUniversalTime leaves a Utc-kind value unchanged and
                                        ' converts Local or Unspecified values from local time.
                                        .Add("@LastAccessedDateUtc", SqlDbType.DateTime).Value = dbd.LastAccessedDateTime.ToUniversalTime
                                        .Add("@LastAccessedSoftware", SqlDbType.NVarChar).Value = dbd.LastAccessedSoftware
                                        cmd.ExecuteNonQuery()
                                    End With
                                End Using
                            Next

                        Else
                            'Try to add modern description information to the database
                            If String.IsNullOrEmpty(newDescription) Then
                                newDescription = "My station's database"
                            End If
                            Using cmd As New SqlCommand("INSERT INTO DescriptionV5 ([Type],[SubType],[Description],[Version],[LastAccessedDateUtc],[LastAccessedSoftware]) " &
                                                                     " VALUES (@Type,@SubType,@Description,@Version,@LastAccessedDateUtc,@LastAccessedSoftware)", databaseConnection, myTransaction)
                                With cmd.Parameters
                                    'set the parameters
                                    .Add("@Type", SqlDbType.Int).Value = databaseType
                                    .Add("@SubType", SqlDbType.Int).Value = 0 'store the version as the whole library information
                                    .Add("@Description", SqlDbType.NVarChar).Value = newDescription
                                    .Add("@Version", SqlDbType.Real).Value = 0
                                    .Add("@LastAccessedDateUtc", SqlDbType.Date).Value = DBNull.Value
                                    .Add("@LastAccessedSoftware", SqlDbType.NVarChar).Value = DBNull.Value
                                    cmd.ExecuteNonQuery()
                                End With
                            End Using
                        End If

                        myTransaction.Commit()

                    Catch ex As Exception
                        'an error has occured (or something has gone badly wrong)
                        If cursor IsNot Nothing Then cursor.DisableCursorOverride = True
                        ___BRDebug.ReportError($"creating the Description table for the database '{databaseConnection.ConnectionString}'", ex, silentMode)
                        myTransaction.Rollback()
                        If cursor IsNot Nothing Then cursor.Dispose() : cursor = Nothing
                        Return False
                    End Try
                End Using
            Catch ex As Exception
                'an error has occured (or something has gone badly wrong)
                ___BRDebug.ReportError("checking the database connection to read in older style description information ", ex, silentMode)
            End Try

        End If


        ResetIsolationLevel(databaseConnection)

        'Check for SETTINGS table information in the database
        If Not CheckTableExists(databaseConnection, "SettingsV5", silentMode:=silentMode) Then
            ' SettingsV5 is created outside any transaction. Its primary key on Item is what keeps
            ' the write functions at one row per setting.
            Try
                Try
                    'The SettingsV5 table wasn't found, so add it to the database
                    Dim sqlDDL As String = "CREATE TABLE [dbo].[SettingsV5](
	                                                    [Item] [nvarchar](250) NOT NULL,
	                                                    [Value] [nvarchar](MAX) NULL,
                                                     CONSTRAINT [PK_SettingsV5] PRIMARY KEY CLUSTERED 
                                                    (
	                                                    [Item] ASC
                                                    )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                                                    ) ON [PRIMARY]"
                    Using cmd As New SqlCommand(sqlDDL, databaseConnection)
                        cmd.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    'an error has occured (or something has gone badly wrong)
                    If cursor IsNot Nothing Then cursor.DisableCursorOverride = True
                    ___BRDebug.ReportError($"creating the SettingsV5 table for the connection '{databaseConnection.ConnectionString}'", ex, silentMode)
                    If cursor IsNot Nothing Then cursor.Dispose() : cursor = Nothing
                    Return False
                End Try

            Catch ex As Exception
                'an error has occured (or something has gone badly wrong)
                ___BRDebug.ReportError("checking the database connection to read in older style settings information ", ex, silentMode)
            End Try
        End If

        ' Leaves the session at ReadCommitted for the caller.
        ResetIsolationLevel(databaseConnection)

        If cursor IsNot Nothing Then cursor.Dispose() : cursor = Nothing
        Return True
    End Function

#End Region

#Region "Database Information Version Functions"

    'DATABASE INFORMATION VERSION FUNCTIONS
    Friend Function SetDatabaseVersion(databaseConnection As SqlConnection, subType As Integer, version As Single, silentMode As Boolean) As Boolean
        '---------------------------------------------------------------------------
        ' SETS THE DATABASE VERSION
        '
        ' INPUT     : subtype          -  the type of database version to set
        '             version          -  the information version to set
        '             silentMode       -  does not warn the user of any database issues; defaults to false.
        '
        ' RETURNS   : true if the version was written, false if an error occured
        ' CREATED   : Feb'14
        '----------------------------------------------------------------------------*/
        'Early exit
        If databaseConnection Is Nothing Then Return False

        ' Every DescriptionV5 row with this SubType is updated, whatever its Type. If no row
        ' matches, nothing changes and True is still returned.
        Try
            'write the information revision number
            Using cmd As New SqlCommand("UPDATE DescriptionV5 SET [Version]=@Version WHERE [SubType]=@SubType", databaseConnection)
                'set the parameters
                With cmd.Parameters
                    .Add("@SubType", SqlDbType.Int).Value = subType
                    .Add("@Version", SqlDbType.Real).Value = version
                End With
                'execute the command
                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            'Database Error
            ___BRDebug.ReportError($"updating the Database Version number {version} (sub type {subType}) for the connection '{databaseConnection.ConnectionString}'", ex, silentMode)
            Return False
        End Try
    End Function
#End Region

#Region "Database command retry wrappers"

    ''' <summary>
    ''' Executes command.ExecuteNonQuery, but retries in case of a cancel
    ''' </summary>
    Friend Function ExecuteNonQueryRetry(command As SqlCommand, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As Integer
        ' With the default retryCount of 5, this makes at most 6 attempts with 5 waits of 250 ms,
        ' about 1.25 s in total, before the last exception is rethrown. Only deadlocks (SQL error
        ' 1205) and InvalidOperationException with this HResult are retried. Everything else is
        ' logged and rethrown at once.
        Do
            Try
                Return command.ExecuteNonQuery()
            Catch e As SqlException
                'If we are being deadlocked, then we need to retry
                If e.Number = 1205 Then
                    ___BRDebug.Append($"Command.ExecuteNonQuery ('{command.CommandText}') Failed with deadlock exception, retrycount={retryCount.ToString}")
                    retryCount -= 1
                    If retryCount < 0 Then Throw
                    Threading.Thread.Sleep(retryIntervalMs)
                Else
                    ___BRDebug.Append($"Command.ExecuteNonQuery ('{command.CommandText}') Failed with SQL exception {e.Message}")
                    Throw
                End If
            Catch e As InvalidOperationException When e.HResult = &H80131509
                ___BRDebug.Append($"Command.ExecuteReaderRetry ('{command.CommandText}') Failed with user cancelled error, retrycount={retryCount.ToString}")
                retryCount -= 1
                If retryCount < 0 Then Throw
                'wait for a retry interval (in milliseconds)
                Threading.Thread.Sleep(retryIntervalMs)
            Catch ex As Exception
                ___BRDebug.Append($"Command.ExecuteNonQuery ('{command.CommandText}') Failed with exception {ex.Message}")
                Throw
            End Try
        Loop While retryCount >= 0
        Return -1
    End Function

    ''' <summary>
    ''' Executes command.ExecuteScalar, but retries in case of a deadlock
    ''' </summary>
    Friend Function ExecuteScalarRetry(command As SqlCommand, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As Object
        ' Only deadlocks are retried here; an InvalidOperationException is rethrown on its first
        ' occurrence. The default counts give at most 6 attempts.
        Do
            Try
                Return command.ExecuteScalar()
            Catch e As SqlException
                'If we are being deadlocked, then we need to retry
                If e.Number = 1205 Then
                    ___BRDebug.Append($"Command.ExecuteScalarRetry ('{command.CommandText}') Failed with deadlock error, retrycount={retryCount.ToString}")
                    retryCount -= 1
                    If retryCount < 0 Then Throw
                    Threading.Thread.Sleep(retryIntervalMs)
                Else
                    Throw
                End If
            Catch ex As Exception
                Throw
            End Try
        Loop While retryCount >= 0
        Return -1
    End Function
    ''' <summary>
    ''' Executes command.ExecuteReader, but retries in case of a cancel
    ''' </summary>
    Friend Function ExecuteReaderRetry(command As SqlCommand, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As SqlDataReader


        ' Deadlocks and InvalidOperationException with this HResult are retried, for up to
        ' retryCount + 1 attempts. The returned reader belongs to the caller, who must close it.
        Do
            Try
                Return command.ExecuteReader()
            Catch e As SqlException
                'If we are being deadlocked, then we need to retry
                If e.Number = 1205 Then
                    ___BRDebug.Append($"Command.ExecuteReaderRetry ('{command.CommandText}') Failed with deadlock error, retrycount={retryCount.ToString}")
                    retryCount -= 1
                    If retryCount < 0 Then Throw
                    Threading.Thread.Sleep(retryIntervalMs)
                Else
                    Throw
                End If
            Catch e As InvalidOperationException When e.HResult = &H80131509
                ___BRDebug.Append($"Command.ExecuteReaderRetry ('{command.CommandText}') Failed with user cancelled error, retrycount={retryCount.ToString}")
                retryCount -= 1
                If retryCount < 0 Then Throw
                'wait for a retry interval (in milliseconds)
                Threading.Thread.Sleep(retryIntervalMs)
            Catch ex As Exception
                Throw
            End Try
        Loop While retryCount >= 0
        Return Nothing
    End Function


#End Region

#Region "Database Script Executor"

    ''' <summary>
    ''' Split a SQL script into its statement(s)
    ''' </summary>
    ''' <param name="sqlScript">The script to split</param>
    ''' <returns>The individual statements</returns>
    Friend Function SplitSqlStatements(sqlScript As String) As IEnumerable(Of String)
        ' Split by "GO" statements
        Dim statements = Regex.Split(
                         sqlScript,
                         "^\s*GO\s*\d*\s*($|\-\-.*$)",
                         RegexOptions.IgnorePatternWhitespace Or
                         RegexOptions.IgnoreCase Or
                         RegexOptions.Multiline)

        ' Remove empties, trim, and return
        Return statements.
          Where(Function(x) Not String.IsNullOrWhiteSpace(x)).
          Select(Function(x) x.Trim(" "c, ControlChars.Cr, ControlChars.Lf))
    End Function

    ''' <summary>
    ''' Attempts to execute the SQL script embedded in 'sqlScript' on the 'cn' database connection
    ''' </summary>
    ''' <param name="cn">The database connection</param>
    ''' <param name="sqlScript">The script to execute</param>
    ''' <param name="silentMode">does not warn the user of any database issues</param>
    ''' <returns>True if all statements executed, False otherwise</returns>
    Friend Function ExecuteSQLScript(cn As SqlConnection, sqlScript As String, silentMode As Boolean) As Boolean

        'Split the SQL code into individual statements - this is nescessary because
        ' 1. the 'go' command is unidenitifiable to SQL itself, and
        ' 2. SQL itself can't do a create, and then commit, and then immediately use the statement, all in one parsed script
        Dim statements = SplitSqlStatements(sqlScript)

        'Cycle through each SQL statement and execute it
        Dim sql As String
        For Each sql In statements
            ' The script is split at lines holding only GO, in any case, with an optional count
            ' and an optional trailing "--" comment. A count after GO does not repeat the batch.
            ' Statements run one by one on cn, in script order, with no transaction. A failure
            ' stops the loop and leaves the earlier statements applied.
            ___BRDebug.Append($"Executing SQL Script '{sql}'")
            'execute the sql code
            Try
                Using cmd As SqlCommand = New SqlCommand(sql, cn)
                    Try
                        ' Four SQL error numbers are caught and ignored below. A statement failing
                        ' with one of them counts as done, and the script goes on.
                        Dim cmdres = cmd.ExecuteNonQuery()
                    Catch ex As SqlException When ex.Number = 2714           'column key already in table
                        'this is usually thrown when we're trying to add an index or key that already exists.
                        'in such cases we just silently continue because we don't know when or where the original
                        'key may have come from
                    Catch ex As SqlException When ex.Number = 1913           'remove index not found
                        'this is usually thrown when we're trying to remove an index or key that has already been
                        'removed previously.  in such cases we just silently continue because we don't know when or
                        'where the original key may have gone.
                    Catch ex As SqlException When ex.Number = 3701           'remove table not found
                        'this is usually thrown when we're trying to remove an table that has already been
                        'removed previously.  in such cases we just silently continue because we don't know when or
                        'where the original key may have gone.
                    Catch ex As SqlException When ex.Number = 1505
                        'this is usually because of trying to add a primary key twice on a transaction
                        'we don't know when or where the original 
                        ' key may have gone.
                    Catch ex As SqlException
                        'there has been an error executing the sql statement
                        ___BRDebug.ReportError($"executing the the SQL script '{sql}'", CType(ex, Exception), silentMode)
                        Return False
                    Catch ex As Exception
                        'there has been an error executing the sql statement
                        ___BRDebug.ReportError($"executing the the SQL script '{sql}'", CType(ex, Exception), silentMode)
                        Return False
                    End Try
                End Using
            Catch ex As Exception
                ___BRDebug.ReportError($"creating a SQL Comand to execute the script '{sql}'", CType(ex, Exception), silentMode)
                Return False
            End Try
        Next
        'All went fine!
        Return True

    End Function

#End Region

#Region "Transactions"

    ''' <summary>
    ''' Creates a new transaction scope of the specified type.
    ''' </summary>
    ''' <param name="isolationLevel">Specifies the isolation level of the transaction scope.</param>
    ''' <returns>A new transaction scope of the specified type.</returns>
    Public Function CreateTransactionScope(Optional ByVal isolationLevel As System.Transactions.IsolationLevel = System.Transactions.IsolationLevel.ReadCommitted) As TransactionScope
        ' Create the transaction scope options
        Dim options = New TransactionOptions With {
                .IsolationLevel = isolationLevel,
                .Timeout = TransactionManager.MaximumTimeout
            }

        ' Return the new transaction scope
        Return New TransactionScope(TransactionScopeOption.RequiresNew, options, TransactionScopeAsyncFlowOption.Enabled)
    End Function


    ''' <summary>
    ''' BeginTransaction without an argument starts at ReadCommitted, and committing it at once
    ''' leaves the session at that level. This undoes a different level left by earlier work on the
    ''' same connection. If a transaction is already pending on cn, or cn is not open,
    ''' BeginTransaction throws and nothing changes.
    ''' </summary>
    Public Sub ResetIsolationLevel(cn As SqlConnection)
        If cn IsNot Nothing Then
            Try
                ' This causes a transaction to occur and close; please note that this doesn't prevent 
                ' possible problems with other code that might interfere with this.
                cn.BeginTransaction.Commit()
            Catch ex As Exception
                'Do nothing, there's no transaction information yet
            End Try
        End If
    End Sub

#End Region

#Region "Check SQL Database Options"

    ''' <summary>
    ''' Values are powers of two so they combine with Or. For example, HasValidOwner Or
    ''' BrokerIsEnabled is 5 and selects only those two checks.
    ''' </summary>
    <Flags>
    Friend Enum CheckSQLDbOptionsFlags
        ''' <summary>
        ''' Check and update the database owner to sa
        ''' </summary>
        HasValidOwner = 1
        ''' <summary>
        ''' Check and update the database to ensure that the READ_COMMITTED_SNAPSHOT option is enabled.
        ''' </summary>
        ReadCommittedSnapshotIsOn = 2
        ''' <summary>
        ''' Check and update the database BROKER is enabled
        ''' </summary>
        BrokerIsEnabled = 4
        ''' <summary>
        ''' Check and update the database AUTO_CLOSE option is disabled
        ''' </summary>
        SetAutoCloseToOff = 8
        'Make sure that the value of any option is a power of 2 (so it makes for bitwissers to configure them)
    End Enum

    ''' <summary>
    ''' Checks for or sets various database options 
    ''' </summary>
    ''' <param name="sqlConnection">The database connection</param>
    ''' <param name="databaseName">The name of the database</param>
    ''' <param name="options">The options to check</param>
    ''' <param name="silentMode">does not warn the user of any database issues</param>
    ''' <returns>False if an option could not be set, True otherwise</returns>
    Friend Function CheckSQLDatabaseOptions(sqlConnection As SqlConnection, databaseName As String, options As CheckSQLDbOptionsFlags, silentMode As Boolean) As Boolean

        ' Options run in this order: owner, snapshot isolation, broker, auto-close. An owner
        ' problem never fails the method. For the other three, the first ALTER DATABASE that fails
        ' returns False and skips the options after it. A failed read of snapshot isolation or
        ' broker counts as off, so that ALTER is still tried. A failed read of auto-close also
        ' counts as off, so nothing is changed.
        ___BRDebug.EnterMethod2(DebugMode.Normal, $"Options: {options}")
        'Making sure SSMS Does not change the connection we have
        ResetIsolationLevel(sqlConnection)

        'The database name is quoted inside square brackets in the ALTER statements
        Dim quotedDatabaseName As String = If(databaseName, "").Replace("]", "]]")

        'Checking the the Database Owner is not set to a specific SSMS logged on name
        If (options And CheckSQLDbOptionsFlags.HasValidOwner) <> 0 Then
            ' Inside [...] a "]" is doubled, so a database named a]b is written [a]]b].
            ___BRDebug.Append("Checking Database Owner via SID")
            ' suser_sname returns NULL when the dbo SID maps to no login on this server. That is
            ' the only case that reassigns the owner to sa, and a read error is ignored.
            Using sqlCmd As New SqlCommand("select suser_sname((select sid from sys.database_principals where name = N'dbo'));", sqlConnection)
                Try
                    Dim dboValue = ExecuteScalarRetry(sqlCmd)
                    If IsDBNull(dboValue) Then
                        ___BRDebug.Append("Setting dbo to sa")
                        'The database owner is not set, we will assume that we want the database owner to be 'SA'
                        Using sqlCmd2 As New SqlCommand($"ALTER AUTHORIZATION ON DATABASE::[{quotedDatabaseName}] TO [sa]", sqlConnection)
                            Try
                                ExecuteNonQueryRetry(sqlCmd2)
                            Catch ex As Exception
                                ___BRDebug.ReportError($"resetting the Database Owner for the database '{databaseName}' to 'sa' (which was being attempted because the current database owner is not set)", ex, silentMode)
                                'Why would this fail?  But whatever, we can just continue on our merry way 
                                'setting the broker and isolation level and all that
                            End Try
                        End Using
                    Else
                        ___BRDebug.Append($"Current dbo:'{dboValue}'")
                    End If
                Catch ex As Exception
                    'Just keep going
                End Try
            End Using
        End If

        'Now check if ARC can read and write to the database silmultaneously
        If (options And CheckSQLDbOptionsFlags.ReadCommittedSnapshotIsOn) <> 0 Then
            Dim isReadCommittedSnapShotOn As Boolean = False
            ___BRDebug.Append("Checking Isolation Level")
            ' The name goes in as a parameter here, while the ALTER uses the bracketed name. Both
            ' come from databaseName.
            Using cmd As New SqlCommand("Select is_read_committed_snapshot_on FROM sys.databases WHERE name=@DBName", sqlConnection)
                cmd.Parameters.Add("@DBName", SqlDbType.NVarChar).Value = databaseName
                Try
                    isReadCommittedSnapShotOn = CBool(ExecuteScalarRetry(cmd))
                Catch ex As Exception
                    'An error here probably means that something is corrupt or broken in the database
                    ___BRDebug.ReportError($"reading the database Isolation Level for the database '{databaseName}' (this may cause problems With reading And writing information from the database)", ex, silentMode)
                End Try
            End Using

            'if we have no problems set the isolation level so we can read and write to the database simautaneously
            If Not isReadCommittedSnapShotOn Then
                ___BRDebug.Append("Altering Isolation Level")
                'try to alter the database to turn on the isolation level
                Try

                    Using cmd2 As New SqlCommand($"ALTER DATABASE [{quotedDatabaseName}] Set READ_COMMITTED_SNAPSHOT On", sqlConnection)
                        cmd2.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    ___BRDebug.ReportError("SQL altering the database To Set the Database Isolation Level", ex, silentMode)
                    'so we didn't manage to turn that on, this may cause 
                    'problems with accessing the database simautaneously. Changing and reading information.
                    'but will not prevent us from accessing or using the database. Database locking errors may appear.
                    ___BRDebug.ExitMethod2(DebugMode.Normal, "Failed To ALTER the database To Set the isolation level")
                    Return False
                End Try
            End If
        End If

        'Now Check if ARC can automatically update the database 
        If (options And CheckSQLDbOptionsFlags.BrokerIsEnabled) <> 0 Then
            Dim sqlBrokerIsEnabled As Boolean = False
            ___BRDebug.Append("Checking Broker is enabled")
            Using cmd3 As New SqlCommand("Select is_broker_enabled FROM sys.databases WHERE name=@DBName", sqlConnection)
                cmd3.Parameters.Add("@DBName", SqlDbType.NVarChar).Value = databaseName
                Try
                    sqlBrokerIsEnabled = CBool(ExecuteScalarRetry(cmd3))
                Catch ex As Exception
                    'Problems with reading from the database
                    ___BRDebug.ReportError($"reading the state of the database Broker for the database '{databaseName}' (this may cause problems with automatically refreshing information from the database)", ex, silentMode)
                End Try
            End Using

            'if the broker services are not enabled then set it
            If Not sqlBrokerIsEnabled Then
                Try
                    ___BRDebug.Append("Setting Broker is enabled")
                    ' WITH ROLLBACK IMMEDIATE rolls back other sessions' open transactions on this
                    ' database so that the change can take effect.
                    Using cmd4 As New SqlCommand($"ALTER DATABASE [{quotedDatabaseName}] Set ENABLE_BROKER With ROLLBACK IMMEDIATE", sqlConnection)
                        cmd4.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    ___BRDebug.ReportError("SQL altering the database To activate the SQL Broker", ex, silentMode)
                    'so we didn't manage to turn that on, this may cause 
                    'problems with accessing the database simautaneously. Changing and reading information.
                    'But will not prevent us from accessing or using the database
                    ___BRDebug.ExitMethod2(DebugMode.Normal, "Failed To ALTER the database To ENABLE BROKER")
                    Return False
                End Try
            End If
        End If

        'Check if Autoclose is turned off, if its on then this may cause 
        ' hanging problems in the stored procedures. Basically runtime disconnects
        If (options And CheckSQLDbOptionsFlags.SetAutoCloseToOff) <> 0 Then
            Dim sqlAutoCloseEnabled As Boolean = False
            ___BRDebug.Append("Checking AutoClose state")
            Using cmd5 As New SqlCommand("Select is_auto_close_on FROM sys.databases WHERE name=@DBName", sqlConnection)
                cmd5.Parameters.Add("@DBName", SqlDbType.NVarChar).Value = databaseName
                Try
                    sqlAutoCloseEnabled = CBool(ExecuteScalarRetry(cmd5))
                Catch ex As Exception
                    ___BRDebug.ReportError($"reading the state of the database autoclose for the database '{databaseName}'", ex, silentMode)
                End Try
            End Using

            'Fix the autoclose option
            If sqlAutoCloseEnabled Then
                Try
                    ___BRDebug.Append("Setting AutoClose to false ")
                    ' NO_WAIT makes the ALTER fail at once, instead of waiting, if it cannot
                    ' complete immediately.
                    Using cmd6 As New SqlCommand($"ALTER DATABASE [{quotedDatabaseName}] SET AUTO_CLOSE OFF WITH NO_WAIT ", sqlConnection)
                        cmd6.ExecuteNonQuery()
                    End Using
                Catch ex As Exception
                    ___BRDebug.ReportError("SQL altering the database To disable auto-close ", ex, silentMode)
                    ___BRDebug.ExitMethod2(DebugMode.Normal, "Failed To ALTER the database To AUTO_CLOSE OFF")
                    Return False
                End Try
            End If
        End If

        ___BRDebug.ExitMethod2(DebugMode.Normal, "Success")
        Return True
    End Function

#End Region

#Region "Database Notification handling"

    ''' <summary>
    ''' Demanding unrestricted SqlClientPermission throws when the code lacks it. Any exception
    ''' gives False.
    ''' </summary>
    Friend Function CanRequestNotifications() As Boolean

        ' In order to use the callback feature of the 
        ' SqlDependency, the application must have 
        ' the SqlClientPermission permission.
        Try
            ' Check for the required permission.
            Dim perm As SqlClientPermission = New SqlClientPermission(Security.Permissions.PermissionState.Unrestricted)
            perm.Demand()

            ' Code to make a SqlDependency follows or call a method that 
            ' contains code to make a SqlDependency.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "T-SQL Database Instance Enumeration"

    ''' <summary>
    ''' Returns a list of existing local SQL Database instances
    ''' </summary>
    ''' <param name="minimumVersion">The minimum version of the instances to return, or Nothing for all instances</param>
    ''' <returns>The names of the instances</returns>
    Friend Function GetLocalSQLDBInstances(minimumVersion As Version) As List(Of String)
        ___BRDebug.EnterMethod2(DebugMode.Normal, "")
        Dim result As New List(Of String)
        Try
            ' On a 64-bit OS both the 32-bit and the 64-bit registry views are read. On a 32-bit
            ' OS only the first pass runs.
            For prc = 1 To 2
                Dim view As RegistryView = If(prc = 1, RegistryView.Registry32, RegistryView.Registry64)
                Using baseKey = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, view)
                    Using instanceKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL", False)
                        If instanceKey IsNot Nothing Then
                            For Each instance As String In instanceKey.GetValueNames()
                                If minimumVersion IsNot Nothing Then
                                    Try
                                        ' The entry's value, not its name, locates the version
                                        ' key. When minimumVersion is set, an instance without a
                                        ' readable CurrentVersion is skipped. Example:
                                        ' "13.0.1601.5" passes a minimumVersion of 11.0.
                                        Dim iver = instanceKey.GetValue(instance)
                                        'Key MAY be different to iver
                                        Using instanceSetupKey = baseKey.OpenSubKey($"SOFTWARE\Microsoft\Microsoft SQL Server\{iver}\MSSQLServer\CurrentVersion", False)
                                            If instanceSetupKey IsNot Nothing Then
                                                If Version.Parse(CStr(instanceSetupKey.GetValue("CurrentVersion"))) >= minimumVersion Then
                                                    ' Names are returned as machine\instance.
                                                    result.Add(Environment.MachineName & "\" & instance)
                                                End If
                                            End If
                                        End Using
                                    Catch ex As Exception
                                        'there is no current version
                                    End Try
                                Else
                                    result.Add(Environment.MachineName & "\" & instance)
                                End If
                            Next
                        End If
                    End Using
                End Using
                If Not Environment.Is64BitOperatingSystem Then Exit For
            Next
            ' An instance found in both registry views would appear twice, so duplicates are
            ' removed. An error returns Nothing rather than an empty list.
            Return result.Select(Function(r) r).Distinct.ToList
        Catch ex As Exception
            Return Nothing
        Finally
            ___BRDebug.ExitMethod2(DebugMode.Normal, "")
        End Try
    End Function

    Friend Function GetLocalDBVersions() As List(Of String)
        '---------------------------------------------------------------------------
        'check for all installed versions of SQL LocalDB.
        '
        'INPUT      : none
        '
        'RETURNS    : List of versions that are LocalDB ran from the server instance
        '
        'CREATED    : Aug'14
        '---------------------------------------------------------------------------
        ___BRDebug.EnterMethod2(DebugMode.Normal, "")
        Dim resultList As New List(Of String)
        Try
            ' Only the registry view native to the OS is read here.
            Dim view As RegistryView = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64, RegistryView.Registry32)
            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, view)
                'check whether SQL Server Express 2014 LocalDB instance is there.
                Using instanceKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server Local DB\Installed Versions", False)
                    If instanceKey IsNot Nothing Then
                        For Each instance As String In instanceKey.GetSubKeyNames()
                            'check for the parent instance
                            Using instanceSetupKey As RegistryKey = instanceKey.OpenSubKey(instance, False)
                                ' Each subkey name is one installed LocalDB version and is added
                                ' as it stands. A subkey that cannot be read is skipped.
                                Try
                                    'The parent instance.
                                    Dim parentInstance As String = instanceSetupKey.GetValue("ParentInstance", "").ToString
                                    resultList.Add(instance)
                                    instanceSetupKey.Close()
                                Catch ex As Exception
                                End Try
                            End Using
                        Next
                    End If
                End Using
            End Using
            Return resultList
        Catch ex As Exception
            Return Nothing
        Finally
            ___BRDebug.ExitMethod2(DebugMode.Normal, "")
        End Try
    End Function

    Friend Function GetLocalDBInstances() As List(Of String)
        '---------------------------------------------------------------------------
        ' REQUESTS ALL SPECIFIC LocalDB instances from the server instance
        '
        ' INPUT     : none
        '
        'NO REGISTRY ENTRY SO WE RUN A COMMAND ON THE LOCAL WINDOWS 
        'QUERY LocalDB Parent instances.
        'RETURNS   : list of localDB parent instance that is hosted in the server instance
        '
        ' CREATED  :  August 2014
        '----------------------------------------------------------------------------
        'cmd init
        ___BRDebug.EnterMethod2(DebugMode.Normal, "")
        Try
            Using process As New Process()
                With process.StartInfo
                    .UseShellExecute = False
                    .RedirectStandardOutput = True
                    ' Running through cmd /C means a missing sqllocaldb produces cmd's error text
                    ' instead of an exception from Process.Start.
                    .FileName = "cmd.exe"
                    .Arguments = "/C sqllocaldb info"
                    .CreateNoWindow = True
                    .WindowStyle = ProcessWindowStyle.Hidden
                End With
                ' The output is read to the end before WaitForExit. Waiting first could block once
                ' the child fills the redirected output pipe.
                process.Start()
                'cmd output value
                Dim output As String = process.StandardOutput.ReadToEnd()
                process.WaitForExit()
                'convert the output into a list
                If output Is Nothing OrElse output.Trim.Length = 0 OrElse output.Contains("not recognized") Then
                    ' An empty output, or cmd's "not recognized" message when the tool is missing,
                    ' returns Nothing rather than an empty list.
                    ___BRDebug.ExitMethod2(DebugMode.Normal, "no results")
                    Return Nothing
                Else
                    ' Each non-blank output line becomes one entry, exactly as printed.
                    Dim newlines As String() = output.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                    Dim results As New List(Of String)
                    For Each instance In newlines
                        'remove all the blank entries.
                        If instance.Trim.Length > 0 Then
                            results.Add(instance)
                        End If
                    Next
                    Return results
                End If
            End Using
        Catch ex As Exception
            Return Nothing
        Finally
            ___BRDebug.ExitMethod2(DebugMode.Normal, "")
        End Try

    End Function

#End Region

#Region "Database Asynchronous"

    Friend Async Function CheckDatabaseExistsAsync(ByVal serverConnectionString As String, databaseName As String, silentMode As Boolean) As Task(Of Boolean)
        '---------------------------------------------------------------------------
        ' CHECKS TO SEE IF A DATABASE EXISTS ON A SERVER
        '
        ' INPUT     : serverConnectionString - the connection to check through (note, we just get the server information, not the database
        '             silentMode - blocks any user warning messages 
        '
        ' RETURNS   : true if the database exists, false if otherwise or a database error occured
        '
        ' CREATED   : Mar'13
        '----------------------------------------------------------------------------*/
        ___BRDebug.EnterMethod($"ConnectionString:'{HidePassword(serverConnectionString)}', DatabaseName='{databaseName}'")
        ' Same rules as CheckDatabaseExists: master replaces any catalog already in the string.
        Dim checkConnection As String = serverConnectionString & ";Initial Catalog=master"

        Dim sql As String = "SELECT COUNT(dbid) FROM MASTER.DBO.SYSDATABASES WHERE [Name]=@DatabaseName"
        Dim found As Boolean = False
        'change the cursor icon
        Dim waitCursor As GaldeLio.Common5.WaitCursor = Nothing
        If Not silentMode Then
            waitCursor = New GaldeLio.Common5.WaitCursor
        End If
        Try
            'Open the database through a connection
            Using cn As New SqlConnection(checkConnection)
                Await cn.OpenAsync()
                'Create the command
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@DatabaseName", SqlDbType.NVarChar).Value = databaseName
                    'Execute the command
                    'Return true if the database was counted
                    found = (Await cmd.ExecuteScalarAsync()) > 0
                End Using
            End Using
            ___BRDebug.ExitMethod("Result:" & CStr(found))
            If waitCursor IsNot Nothing Then
                waitCursor.Dispose()
                waitCursor = Nothing
            End If
            Return found
        Catch ex As Exception
            'an error has occured (or something has gone badly wrong)
            If waitCursor IsNot Nothing Then waitCursor.DisableCursorOverride = True
            ___BRDebug.ReportError($"checking to see of the database '{databaseName}' exists via connection '{HidePassword(serverConnectionString)}'", ex, silentMode)
            ___BRDebug.ExitMethod("Failed")
            If waitCursor IsNot Nothing Then waitCursor.Dispose()
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Same contract as ReadAllTables: an empty list when nothing matches, and Nothing for a null
    ''' connection or an error.
    ''' </summary>
    Friend Async Function ReadAllTablesAsync(databaseConnection As SqlConnection, nameLike As String, silentMode As Boolean) As Task(Of List(Of String))
        '---------------------------------------------------------------------------
        'reads all table names from the current database
        '
        'INPUT      : databaseConnection    - the database to check
        '             nameLike              - an optional table name to be like
        '
        'RETURNS    : a list of table names
        '
        'CREATED    : Feb'14
        '---------------------------------------------------------------------------
        'early exit
        If databaseConnection Is Nothing Then Return Nothing

        Try
            Dim sql As String = "SELECT name from sys.tables WHERE TYPE = 'U'"

            If Not String.IsNullOrWhiteSpace(nameLike) Then
                sql &= " AND  [NAME] LIKE @nameLike"
            End If

            Using cmd As New SqlCommand(sql, databaseConnection)

                'set the parameters
                If Not String.IsNullOrWhiteSpace(nameLike) Then
                    cmd.Parameters.Add("@nameLike", SqlDbType.NVarChar).Value = nameLike
                End If

                Dim result As New List(Of String)
                Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()

                    While Await reader.ReadAsync()
                        'get the table name
                        result.Add(SafeItem(CType(reader, DbDataReader), "Name", ""))
                    End While

                End Using
                Return result
            End Using
        Catch ex As Exception
            ___BRDebug.ReportError($"reading table names {If(nameLike, "")} from the database connection {databaseConnection.ConnectionString} ", ex, silentMode)
            'Returns no information
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens its own connection and disposes of it when the awaited update finishes, including on
    ''' error.
    ''' </summary>
    Friend Async Function SetDatabaseLastAccessedAsync(connectionString As String, subType As Integer, lastAccessedUtc As DateTime, lastAccessedSoftware As String, silentMode As Boolean) As Task(Of Boolean)
        Try
            Using cn As New SqlConnection(connectionString)
                Await cn.OpenAsync()
                Return Await SetDatabaseLastAccessedAsync(cn, subType, lastAccessedUtc, lastAccessedSoftware, silentMode)
            End Using
        Catch ex As Exception
            ___BRDebug.ReportError(Nothing, $"updating the Database Last Accessed {lastAccessedUtc.ToString} (UTC) (sub type {subType}) for the connection '{HidePassword(connectionString)}'", ex, silentMode, False)
            Return False
        End Try

    End Function

    Friend Async Function SetDatabaseLastAccessedAsync(databaseConnection As SqlConnection, subType As Integer, lastAccessedUtc As DateTime, lastAccessedSoftware As String, silentMode As Boolean) As Task(Of Boolean)
        '---------------------------------------------------------------------------
        ' Changes the last accessed property in the database
        '
        ' CREATED   : Nov 2016
        '----------------------------------------------------------------------------*/
        'Early exit
        If databaseConnection Is Nothing Then Return False

        Try
            'write the last accessed information
            Using cmd As New SqlCommand("UPDATE DescriptionV5 
                                                   SET [LastAccessedDateUtc]=@LastAccessedDateUtc, [LastAccessedSoftware]=@LastAccessedSoftware
                                                   WHERE [SubType]=@SubType", databaseConnection)
                'set the parameters
                With cmd.Parameters
                    .Add("@SubType", SqlDbType.Int).Value = subType
                    ' ToUniversalTime shifts Local and Unspecified values from local time; pass a
                    ' Utc-kind value to store it unchanged. Every row with this SubType is
                    ' updated.
                    .Add("@LastAccessedDateUtc", SqlDbType.DateTime).Value = lastAccessedUtc.ToUniversalTime
                    .Add("@LastAccessedSoftware", SqlDbType.NVarChar).Value = lastAccessedSoftware
                End With
                'execute the command
                Await cmd.ExecuteNonQueryAsync()
                Return True
            End Using
        Catch ex As Exception
            'Database Error
            ___BRDebug.ReportError(Nothing, $"updating the Database Last Accessed {lastAccessedUtc.ToString} (UTC) (sub type {subType}) for the connection '{databaseConnection.ConnectionString}'", ex, silentMode, False)
            Return False
        End Try
    End Function


#Region "Database command retry wrappers"

    ''' <summary>
    ''' Executes command.ExecuteNonQuery, but retries in case of a cancel
    ''' </summary>
    Friend Async Function ExecuteNonQueryRetryAsync(command As SqlCommand, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As Task(Of Integer)
        ' Same limits as ExecuteNonQueryRetry: with the defaults, at most 6 attempts.
        Do
            Try
                Return Await command.ExecuteNonQueryAsync()
            Catch e As SqlException
                'If we are being deadlocked, then we need to retry
                If e.Number = 1205 Then
                    ___BRDebug.Append($"Command.ExecuteNonQuery ('{command.CommandText}') Failed with deadlock exception, retrycount={retryCount.ToString}")
                    retryCount -= 1
                    If retryCount < 0 Then Throw
                Else
                    ___BRDebug.Append($"Command.ExecuteNonQuery ('{command.CommandText}') Failed with SQL exception {e.Message}")
                    Throw
                End If
            Catch e As InvalidOperationException When e.HResult = &H80131509
                ___BRDebug.Append($"Command.ExecuteReaderRetry ('{command.CommandText}') Failed with user cancelled error, retrycount={retryCount.ToString}")
                retryCount -= 1
                If retryCount < 0 Then Throw
                'wait for a retry interval (in milliseconds)
                Threading.Thread.Sleep(retryIntervalMs)
            Catch ex As Exception
                ___BRDebug.Append($"Command.ExecuteNonQuery ('{command.CommandText}') Failed with exception {ex.Message}")
                Throw
            End Try
            ' Reached only after a retryable failure, because success returns and every other
            ' failure throws. For a deadlock this is the only pause before the next attempt.
            Await Task.Delay(retryIntervalMs)
        Loop While retryCount >= 0
        Return -1
    End Function

    ''' <summary>
    ''' Executes command.ExecuteScalar, but retries in case of a cancel
    ''' </summary>
    Friend Async Function ExecuteScalarRetryAsync(command As SqlCommand, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As Task(Of Object)
        ' Unlike the synchronous ExecuteScalarRetry, this also retries InvalidOperationException
        ' with this HResult.
        Do
            Try
                Return Await command.ExecuteScalarAsync()
            Catch e As SqlException
                'If we are being deadlocked, then we need to retry
                If e.Number = 1205 Then
                    ___BRDebug.Append($"Command.ExecuteScalarRetryAsync ('{command.CommandText}') Failed with deadlock error, retrycount={retryCount.ToString}")
                    retryCount -= 1
                    If retryCount < 0 Then Throw
                    Threading.Thread.Sleep(retryIntervalMs)
                Else
                    Throw
                End If
            Catch e As InvalidOperationException When e.HResult = &H80131509
                ___BRDebug.Append($"Command.ExecuteReaderRetry ('{command.CommandText}') Failed with user cancelled error, retrycount={retryCount.ToString}")
                retryCount -= 1
                If retryCount < 0 Then Throw
                'wait for a retry interval (in milliseconds)
                Threading.Thread.Sleep(retryIntervalMs)
            Catch ex As Exception
                Throw
            End Try
        Loop While retryCount >= 0
        Return -1
    End Function

    ''' <summary>
    ''' Executes command.ExecuteReader, but retries in case of a cancel
    ''' </summary>
    Friend Async Function ExecuteReaderRetryAsync(command As SqlCommand, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As Task(Of SqlDataReader)
        ' Runs without a cancellation token.
        Return Await ExecuteReaderRetryAsync(command, Nothing, retryCount, retryIntervalMs)
    End Function

    ''' <summary>
    ''' Executes command.ExecuteReader, but retries in case of a cancel
    ''' </summary>
    Friend Async Function ExecuteReaderRetryAsync(command As SqlCommand, cancellationToken As Threading.CancellationToken?, Optional retryCount As Integer = 5, Optional retryIntervalMs As Integer = DatabaseFn.RETRY_INTERVAL_MS) As Task(Of SqlDataReader)
        Do
            Try
                If cancellationToken.HasValue Then
                    Return Await command.ExecuteReaderAsync(cancellationToken.Value)
                Else
                    Return Await command.ExecuteReaderAsync()
                End If
            Catch e As TaskCanceledException
                ' Cancellation through the token is rethrown at once and never retried.
                Throw
            Catch e As SqlException
                'If we are being deadlocked, then we need to retry
                If e.Number = 1205 Then
                    ___BRDebug.Append($"Command.ExecuteReaderRetryAsync ('{command.CommandText}') Failed with deadlock error, retrycount={retryCount.ToString}")
                    retryCount -= 1
                    If retryCount < 0 Then Throw
                    Threading.Thread.Sleep(retryIntervalMs)
                Else
                    Throw
                End If
            Catch e As InvalidOperationException When e.HResult = &H80131509
                ___BRDebug.Append($"Command.ExecuteReaderRetry ('{command.CommandText}') Failed with user cancelled error, retrycount={retryCount.ToString}")
                retryCount -= 1
                If retryCount < 0 Then Throw
                'wait for a retry interval (in milliseconds)
                Threading.Thread.Sleep(retryIntervalMs)
            Catch ex As Exception
                Throw
            End Try
        Loop While retryCount >= 0
        Return Nothing
    End Function


#End Region


#End Region

End Module
