Imports System.IO
Module modData

    ''' <summary>
    ''' Add a <c>DataColumn</c> to a <c>DataTable</c>.
    ''' </summary>
    ''' <param name="dt"><c>DataTable</c> to which the column is to be added.</param>
    ''' <param name="Name">The "column name" of the data column.</param>
    ''' <param name="Caption">The "caption" of the data column.  Usually the same as "name", but often becomes the column header in a <c>DataGridView</c></param>
    ''' <param name="AllowNull">Boolean value indicating whether column is permitted to contain null values (<c>True</c>/<c>False</c>).</param>
    ''' <param name="IsUnique">Boolean value indicating whether column values much be unique within table (<c>True</c>/<c>False</c>).</param>
    ''' <param name="DefaultValue">Default value of the column.  Passed as any type compatible with the type of the column being added.  To set up the column to autoincrement, default value should be passed as a string value formatted as <empty>&lt;auto|<integer>&gt;</empty> (e.g., '&lt;auto|0&gt;' or  '&lt;auto|100&gt;'</param>
    ''' <param name="ErrMsg">Error message returned when an error occurs in adding column (returned "by reference).</param>
    ''' <returns>Boolean value (<c>True</c>/<c>False</c>) indicating whether operation was a success.</returns>
    ''' <remarks>A side benefit to this procedure is the ability easily to create and add an auto-incrementing data column to a data table.</remarks>
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  Caption As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As Object,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Try
            Dim s As String
            ' DataType comes from the runtime type of DefaultValue, so a Nothing default throws
            ' here and comes back as a False return with ErrMsg set. An auto default such as
            ' "<auto|100>" first makes the column String-typed. Turning on AutoIncrement then
            ' coerces that non-integer type to Int32.
            Dim dc As New DataColumn With {.DataType = DefaultValue.GetType,
                                      .ColumnName = Name,
                                      .Caption = Caption,
                                      .AllowDBNull = AllowNull,
                                      .Unique = IsUnique}

            ' The pattern needs the literal text "<auto|" and a closing ">". A non-string
            ' DefaultValue is converted to text before matching, so an Integer 5 becomes "5" and
            ' takes the plain-default branch.
            If DefaultValue Like "<auto|*>" Then
                dc.AutoIncrement = True
                s = DefaultValue
                s = Replace(s, "<auto|", "")
                s = Replace(s, ">|", "")
                ' Val reads only the leading numeric part. "<auto|100>" becomes "100>" once the
                ' prefix is removed, and Val yields a seed of 100. Non-numeric text yields 0.
                dc.AutoIncrementSeed = Val(s)
            Else
                ' Only non-auto columns get a DefaultValue. An auto-increment column takes its
                ' values from the seed instead.
                dc.DefaultValue = DefaultValue
            End If
            ' Adding a column whose name already exists in the table throws. The exception is
            ' reported as a False return, not rethrown.
            dt.Columns.Add(dc)
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

#Region "AddDataColumn - Integer"
    ''' <summary>
    ''' The typed overloads always use the column name as the caption. Unlike the general version,
    ''' they also log the exception before returning False.
    ''' </summary>
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As Integer,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.Int32")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region

#Region "AddDataColumn - String"
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As String,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.String")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region

#Region "AddDataColumn - Date"
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As Date,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.DateTime")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region

#Region "AddDataColumn - TimeSpan"
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As TimeSpan,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.TimeSpan")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region

#Region "AddDataColumn - Single"
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As Single,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.Single")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region

#Region "AddDataColumn - Double"
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As Double,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.Double")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region

#Region "AddDataColumn - Boolean"
    Friend Function AddDataColumn(ByRef dt As DataTable, Name As String,
                                  AllowNull As Boolean, IsUnique As Boolean,
                                  DefaultValue As Boolean,
                                  Optional ByRef ErrMsg As String = "") As Boolean
        Dim colNew As DataColumn

        Try
            colNew = New DataColumn
            With colNew
                .DataType = Type.GetType("System.Boolean")
                .AllowDBNull = AllowNull
                .Unique = IsUnique
                .Caption = Name
                .ColumnName = Name
                .DefaultValue = DefaultValue
            End With
            dt.Columns.Add(colNew)
            Return True 'success
        Catch ex As Exception
            LogException(ex, False)
            ErrMsg = ex.Message
            Return False 'failure
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Get the value of a field in a data table
    ''' </summary>
    ''' <param name="ds">Dataset in which the data table resides.</param>
    ''' <param name="strTable">Table containing the desired field value.</param>
    ''' <param name="strIndexColumn">Column used to identify the correct record (row).</param>
    ''' <param name="strIndexValue">Value in the index column used to identify the correct record (row).</param>
    ''' <param name="strValueColumn">Column containing the desired field value.</param>
    ''' <param name="strValue">The field value (returned "by reference").</param>
    ''' <param name="strDefault">An optional default value.  If the record isn't found, or if the value is null, this procedure will normally return 'False' along with an appropriate error message.  If a default value has been specified, though, the procedure will instead simply return the default, and the return value will be 'True'.</param>
    ''' <param name="ErrMsg">Error message generated if the operation fails.</param>
    ''' <returns>A boolean value (<c>True</c> or <c>False</c>) indicating whether the method succeeded or failed.  If not successful, an error message is returned via 'ErmMsg'.</returns>
    Friend Function GetDataSetValue(ByRef ds As DataSet, strTable As String, strIndexColumn As String, strIndexValue As String, strValueColumn As String, ByRef strValue As String, Optional strDefault As String = Nothing, Optional ByRef ErrMsg As String = "") As Boolean
        Dim dr() As DataRow
        Try
            'Get the needed record
            dr = ds.Tables(strTable).Select(strIndexColumn & " = '" & Replace(strIndexValue, "'", "''") & "'")
            ' A default counts as provided whenever it is not Nothing. An empty string default
            ' therefore turns "not found" into success with an empty value.
            If dr.Length = 0 Then
                'No record returned
                If IsNothing(strDefault) Then
                    'No default -- return failure
                    ErrMsg = "Record not found!"
                    Return False
                Else
                    'Default provided
                    strValue = strDefault
                    Return True
                End If
            Else
                'Record found
                If IsDBNull(dr(0)(strValueColumn)) Then
                    'DBNull returned
                    If IsNothing(strDefault) Then
                        'No default -- return failure
                        ErrMsg = "Value is null!"
                        Return False
                    Else
                        'Default provided
                        strValue = strDefault
                        Return True
                    End If
                Else
                    'Value was returned -- return it
                    strValue = dr(0)(strValueColumn)
                    Return True
                End If
            End If
        Catch ex As Exception
            ' Every exception falls back to the default when one is given, including a missing
            ' table or column. A misspelled name then looks like success.
            If IsNothing(strDefault) Then
                'No default provided -- return failure
                ErrMsg = "Error getting value:  " & ex.Message
                Return False
            Else
                'Default provided -- return it
                strValue = strDefault
                Return True
            End If
        End Try
    End Function

    ''' <summary>
    ''' Only DBNull is replaced. Any other value is converted to Date, and Nothing converts to
    ''' Date's zero value, not to DefaultDate.
    ''' </summary>
    Friend Function GetDBdate(dbDate As Object, Optional DefaultDate As Date = #1/1/1900#) As Date
        If IsDBNull(dbDate) Then dbDate = DefaultDate
        Return dbDate
    End Function

    ''' <summary>
    ''' The result is Object, so a non-null value is handed back with its original type rather than
    ''' converted to Double.
    ''' </summary>
    Friend Function GetDBdouble(dbDouble As Object, Optional DefaultDouble As Double = 0) As Object
        If IsDBNull(dbDouble) Then Return DefaultDouble Else Return dbDouble
    End Function

    ''' <summary>
    ''' Only DBNull is replaced. Nothing passes through as a Nothing string, not as DefaultString.
    ''' </summary>
    Friend Function GetDBstring(dbString As Object, Optional DefaultString As String = "") As String
        If IsDBNull(dbString) Then dbString = DefaultString
        Return dbString
    End Function

    ''' <summary>
    ''' Loads data from an XML file into a data table
    ''' </summary>
    ''' <param name="FileName">Path and filename of the XML data file.</param>
    ''' <param name="ds">Name of the dataset into which the file data is loaded.  If the table does not exist, it will be created, replacing any existing table with the same name.</param>
    ''' <param name="ErrMsg">Error message returned from the method (by reference).  Empty if no error occurred.</param>
    ''' <returns><c>True</c> or <c>False</c>, depending upon the success or failure of the operation.</returns>
    Friend Function LoadXMLdata(FileName As String, ByRef ds As DataSet, Optional ByRef TableNames() As String = Nothing, Optional ByRef ErrMsg As String = "") As Boolean


        Try
            ' A missing file is reported through ErrMsg rather than left to ReadXml.
            If Not File.Exists(FileName) Then Throw New ApplicationException("XML data file """ & FileName & """ not found!")
            ' A new DataSet always replaces the caller's, so existing tables are discarded rather
            ' than merged. If ReadXml fails, ds is left holding the new, possibly partial set.
            ds = New DataSet
            ' Column types come from an inline schema when the file has one, as SaveXMLdata
            ' writes. Without one, ReadXml infers the structure and values load as strings.
            ds.ReadXml(FileName)

            ' With no tables this is ReDim to -1, which gives an empty array rather than Nothing.
            ReDim TableNames(ds.Tables.Count - 1)
            For i As Integer = 0 To ds.Tables.Count - 1
                TableNames(i) = ds.Tables(i).TableName
            Next


            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Loads an XML data string into a data table
    ''' </summary>
    ''' <param name="strData">String containing the XML data.</param>
    ''' <param name="ds">Name of the dataset into which the string data is loaded.</param>
    ''' <param name="ErrMsg">Error message returned from the method (by reference).  Empty if no error occurred.</param>
    ''' <returns><c>True</c> or <c>False</c>, depending upon the success or failure of the operation.</returns>
    Friend Function LoadXMLstring(strData As String, ByRef ds As DataSet, Optional ByRef TableNames() As String = Nothing, Optional ByRef ErrMsg As String = "") As Boolean
        Try

            Dim xml As New StringReader(strData)
            ds = New DataSet
            ' The same schema rule applies here: types survive only if the string carries an
            ' inline schema.
            ds.ReadXml(xml)
            ReDim TableNames(ds.Tables.Count - 1)
            For i As Integer = 0 To ds.Tables.Count - 1
                TableNames(i) = ds.Tables(i).TableName
            Next
            Return True
        Catch ex As Exception
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every type except these four counts as numeric, e.g. GetType(TimeSpan) or GetType(Object)
    ''' returns True.
    ''' </summary>
    Friend Function IsNumericType(t As Type) As Boolean
        If t Is GetType(Boolean) Then Return False
        If t Is GetType(Char) Then Return False
        If t Is GetType(Date) Then Return False
        If t Is GetType(String) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Return a non-null value from a possibly null value.
    ''' </summary>
    ''' <param name="dbValue">Value to be evaluated (usually retrieved from a database).</param>
    ''' <param name="t">Expected type of dbValue.</param>
    ''' <param name="DefaultValue">Value to be used if dbValue is null.  If not specified, type-specific defaults will be used.</param>
    Friend Function NoNull(dbValue As Object, t As Type, Optional DefaultValue As Object = Nothing) As Object
        ' An explicit Nothing default cannot be told apart from no default, so it is replaced by
        ' the type-based value.
        If IsNothing(DefaultValue) Then
            If t Is GetType(Boolean) Then
                DefaultValue = False
            ElseIf t Is GetType(Char) Then
                DefaultValue = Chr(0)
            ElseIf t Is GetType(Date) Then
                DefaultValue = DateTime.MinValue
            ElseIf t Is GetType(String) Then
                DefaultValue = ""
            Else
                ' The fallback is a boxed Integer 0 whatever t is, so t = GetType(Double) returns
                ' Integer 0, not Double 0.0.
                DefaultValue = 0
            End If
        End If
        ' dbValue is returned unconverted. t only chooses the default.
        If IsDBNull(dbValue) Or IsNothing(dbValue) Then Return DefaultValue Else Return dbValue
    End Function


    ''' <summary>
    ''' Saves data from an XML table to a file
    ''' </summary>
    ''' <param name="FileName">Path and filename of the XML data file.</param>
    ''' <param name="ds">Name of the dataset from which the file data is taken.</param>
    ''' <param name="ErrMsg">Error message returned from the method (by reference).  Empty if no error occurred.</param>
    ''' <returns><c>True</c> or <c>False</c>, depending upon the success or failure of the operation.</returns>
    Friend Function SaveXMLdata(FileName As String, ByRef ds As DataSet, Optional ByRef ErrMsg As String = "") As Boolean
        Try
            ' The old file is removed before writing. If WriteXml then fails, no file remains at
            ' that path.
            If File.Exists(FileName) Then File.Delete(FileName)
            ' WriteSchema embeds the schema so LoadXMLdata restores the column types instead of
            ' inferring strings.
            ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
            File.SetLastWriteTime(FileName, Now())

            Return True
        Catch ex As Exception
            ErrMsg = "Error saving data to XML file """ & FileName & """:  " & vbNewLine & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Set the value of a field in a data table
    ''' </summary>
    ''' <param name="ds">Dataset in which the data table resides.</param>
    ''' <param name="strTable">Table containing the desired field.</param>
    ''' <param name="strIndexColumn">Column used to identify the correct record (row).</param>
    ''' <param name="strIndexValue">Value in the index column used to identify the correct record (row).</param>
    ''' <param name="strValueColumn">Column containing the desired field value</param>
    ''' <param name="strValue">Value to be set.</param>
    ''' <param name="ErrMsg">Error message, if operation fails (returned "by reference").</param>
    ''' <returns>Boolean value indicating whether the operation was successful.</returns>
    Friend Function SetDataSetValue(ByRef ds As DataSet, strTable As String, strIndexColumn As String, strIndexValue As String, strValueColumn As String, strValue As String, Optional ByRef ErrMsg As String = "") As Boolean
        Try
            ' The same quote doubling as in GetDataSetValue keeps a value containing an apostrophe
            ' from breaking the filter.
            Dim dr() As DataRow = ds.Tables(strTable).Select(strIndexColumn & " = '" & Replace(strIndexValue, "'", "''") & "'")
            If dr.Length = 0 Then
                'Record doesn't exist yet -- add it
                Dim drNew As DataRow
                ' A new row sets only the index and value columns. Other columns take their
                ' defaults, and Add throws if a non-null column without a default, or a unique
                ' constraint, is violated.
                drNew = ds.Tables(strTable).NewRow
                drNew(strIndexColumn) = strIndexValue
                ' strValue is converted to the column's type on assignment. Text that does not
                ' fit, e.g. "abc" into an Int32 column, throws and returns False.
                drNew(strValueColumn) = strValue
                ds.Tables(strTable).Rows.Add(drNew)
            Else
                'Record already exists -- simply modify value
                dr(0)(strValueColumn) = strValue
            End If
            ' AcceptChanges commits every pending change in every table of the DataSet, not just
            ' this row. Afterwards GetChanges finds nothing to report.
            ds.AcceptChanges()
            Return True 'Success
        Catch ex As Exception
            ErrMsg = "Error setting value:  " & ex.Message
            Return False 'failure
        End Try
    End Function
End Module

Module modRegistry

    ''' <summary>
    ''' The assembly's GuidAttribute supplies the registry subkey name under Software. Indexing the
    ''' first element throws if the assembly carries no such attribute.
    ''' </summary>
    Friend Function GetMyGUID() As String
        Dim thisAssembly As System.Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim guidAttributes As System.Runtime.InteropServices.GuidAttribute()
        Dim myGUID As System.Runtime.InteropServices.GuidAttribute
        guidAttributes = CType(thisAssembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), True), System.Runtime.InteropServices.GuidAttribute())
        myGUID = guidAttributes(0)
        Return myGUID.Value
    End Function

    ''' <summary>
    ''' ValueType is used only when writing. Reading returns whatever kind is stored, and a missing
    ''' key or value returns Nothing.
    ''' </summary>
    Friend Property CurrentUserRegistryValue(strKeyName As String, strValueName As String, ValueType As Microsoft.Win32.RegistryValueKind) As Object
        Get
            Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKeyName, False) 'Open registry key for reading
                If IsNothing(rk) Then
                    Return Nothing
                Else
                    Return rk.GetValue(strValueName, Nothing)
                End If
            End Using
        End Get
        Set(value As Object)
            ' CreateSubKey works relative to HKEY_CURRENT_USER and makes sure the key exists
            ' before the value is written.
            My.Computer.Registry.CurrentUser.CreateSubKey(strKeyName).Close() 'Create or open the subkey 
            ' Registry.SetValue needs the full path including the hive name, hence the explicit
            ' prefix here.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\" & strKeyName, strValueName, value, ValueType) 'Write the registry value
        End Set
    End Property

    ''' <summary>
    ''' Getting/setting DWord-type (8-character hexadecimal value) registry values
    ''' </summary>
    Friend Property RegistryValue_DWord(N As Integer) As Integer
        Get
            Dim value As Integer = CurrentUserRegistryValue("Software\" & GetMyGUID(), N.ToString("00"), Microsoft.Win32.RegistryValueKind.DWord)
            If IsNothing(value) Then Return 0 Else Return value
        End Get
        Set(value As Integer)
            CurrentUserRegistryValue("Software\" & GetMyGUID(), N.ToString("00"), Microsoft.Win32.RegistryValueKind.DWord) = value
        End Set
    End Property

    ''' <summary>
    ''' Getting/setting String registry values
    ''' </summary>
    Friend Property RegistryValue_String(N As Integer) As String
        Get
            ' The value name is N as decimal text, so N = 3 reads the value named "3".
            Return CurrentUserRegistryValue("Software\" & GetMyGUID(), N.ToString(), Microsoft.Win32.RegistryValueKind.String)
        End Get
        Set(value As String)
            CurrentUserRegistryValue("Software\" & GetMyGUID(), N.ToString(), Microsoft.Win32.RegistryValueKind.String) = value
        End Set
    End Property

    ''' <summary>
    ''' These keys include the hive name, the form Registry.GetValue and SetValue expect.
    ''' </summary>
    Friend ReadOnly Property KeyName As String
        Get
            Return "HKEY_CURRENT_USER\Software\" & GetMyGUID()
        End Get
    End Property

    Friend ReadOnly Property KeyName(strName As String) As String
        Get
            Return "HKEY_CURRENT_USER\Software\" & strName
        End Get
    End Property

    Friend ReadOnly Property KeyName(strTrademark As String, strName As String) As String
        Get
            Return "HKEY_CURRENT_USER\Software\" & strTrademark & "\" & strName
        End Get
    End Property

    ''' <summary>
    ''' This field is computed once, from Trademark and AssemblyName, giving
    ''' Software\&lt;Trademark&gt;\&lt;AssemblyName&gt; under the current user.
    ''' </summary>
    Friend MyKeyName As String = KeyName(My.Application.Info.Trademark, My.Application.Info.AssemblyName)
End Module

Module modEnumWindows
    Private errMessage As String

#Region "API function and summary area for Windows enumerations"

    ''' <summary>
    ''' This list is shared by every call. getWindowList clears it first, so each call replaces the
    ''' previous snapshot.
    ''' </summary>
    Private WindowList As New ArrayList
    Friend VisibleWindows() As strucWindowInfo
    Private Function EnumWindowProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
      ' *** This Function receives messages as it loops through
      ' *** all the top level windows on the system
      ' reads system title bar caption
        Dim strTitle As New System.Text.StringBuilder(255)
        Try
            ' Only windows that are visible and not minimized are kept, so hidden and iconic
            ' windows never get a Z position.
            If IsWindowVisible(hwnd) And Not IsIconic(hwnd) Then
                ' The count includes the terminating null, so at most 254 title characters are
                ' read and longer titles are cut.
                GetWindowText(hwnd, strTitle, 255)
                ' Entries are stored as "handle, title". Splitting later uses only the first
                ' comma, so commas inside a title are preserved.
                WindowList.Add(hwnd & ", " & strTitle.ToString)
            End If
        Catch ex As Exception
            errMessage = ex.Message
            ' Returning False stops the enumeration, so windows after this point are not listed.
            Return False
        End Try
        Return True ' return True to continue to loop
    End Function

    Public Delegate Function MyDelegateCallBack(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
    Public Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As MyDelegateCallBack, ByVal lParam As Integer) As Integer
    Public Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As IntPtr) As Boolean
    Public Declare Function IsIconic Lib "user32" (ByVal hwnd As IntPtr) As Boolean
    Public Declare Auto Function GetWindowText Lib "user32" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer


#End Region

    ''' <summary>
    ''' Load the 'VisibleWindows' array with a list of all of currently-visible windows.
    ''' </summary>
    ''' <param name="errorMessage">Error message returned it procedure is not successful.</param>
    ''' <returns>Boolean value indicating whether the procedure was successful.</returns>
    Public Function getWindowList(Optional ByRef errorMessage As String = "") As Boolean
        WindowList.Clear()
        Try
            ' The local reference keeps the delegate alive for the whole synchronous EnumWindows
            ' call.
            Dim myCallBack As New MyDelegateCallBack(AddressOf EnumWindowProc)
            ' *** Loop through the top-level windows
            EnumWindows(myCallBack, 0)
        Catch ex As Exception
            errorMessage = errMessage
            Return False
        End Try
        ' EnumWindows visits top-level windows from the top of the stacking order down, so an
        ' index here is a Z position with 0 as topmost. An empty list gives ReDim to -1, an empty
        ' array.
        ReDim VisibleWindows(WindowList.Count - 1)
        Dim i As Integer
        For i = 0 To WindowList.Count - 1
            ' x is the 1-based position of the first comma. "1234, Notepad" gives x = 5, handle
            ' "1234" and, after Trim, title "Notepad".
            Dim x As Integer = InStr(WindowList(i), ",")
            VisibleWindows(i).hWnd = Val(Mid(WindowList(i), 1, x - 1))
            VisibleWindows(i).Title = Trim(Mid(WindowList(i), x + 1))
        Next

        Return True
    End Function

    Friend Structure strucWindowInfo
        Dim hWnd As IntPtr
        Dim Title As String
    End Structure

    ''' <summary>
    ''' The result reflects the last getWindowList snapshot, which must have run first. The first
    ''' match wins, and -1 with False means not found.
    ''' </summary>
    Friend Function GetZorder(hWnd As IntPtr, ByRef z As Integer) As Boolean
        For i As Integer = 0 To VisibleWindows.Length - 1
            If VisibleWindows(i).hWnd = hWnd Then
                z = i
                Return True
            End If
        Next
        z = -1
        Return False
    End Function

    Friend Function GetZorder(strTitle As String, ByRef z As Integer) As Boolean
        For i As Integer = 0 To VisibleWindows.Length - 1
            ' Titles must match exactly. With duplicate titles, the topmost window's position is
            ' returned.
            If VisibleWindows(i).Title = strTitle Then
                z = i
                Return True
            End If
        Next
        z = -1
        Return False
    End Function

End Module
