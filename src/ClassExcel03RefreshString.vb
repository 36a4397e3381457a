' Builds a block of labelled settings text from a list of field descriptors and attaches it to an
' Excel export of a DataTable. WriteExcel first calls GetRefreshString. That method groups
' consecutive fields by topic in ConvertFieldageToArray, joins the groups with
' GenerateQueryStringSet, and builds a table in eCreateTable only to read back its column captions
' and type names. ConvertFieldageToArray must run before eCreateTable because it sets eMaxNoOfKey
' and the matching topic, which decide how many key columns the table gets and which eColumn_spec
' rows name them. The public fields and the eCOID property hold the values written into the text,
' so set them before calling WriteExcel or GetRefreshString.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports VB = Microsoft.VisualBasic

Public Class ClassExcel03RefreshString

    ''' <summary>
    ''' Separates items inside one setting value; "###" plus a newline separates whole settings, and
    ''' "@@@" separates topic groups inside the query setting.
    ''' </summary>
    Private Const eFieldDelimeter As String = "|||"

    'Refresh Data String
    Private MycReportLayout As String = "tFormatSetting="
    ''' <summary>
    ''' These labels and the ones around them prefix each setting line in GetRefreshString, as label
    ''' then value, for example tFormatExcel=1.
    ''' </summary>
    Private MycExcelFormat As String = "tFormatExcel="
    Private MycSortedColumn As String = "tRankingField="
    Private MycQueryString As String = "tSearchString="
    Private MycFieldDataType As String = "tFieldType="
    Private MycFieldHeader As String = "tFieldName="
    Private MycCOID As String = "tLockIDDateCell="

    Private MycDateDescending As String = "tDescending="
    Private MycUseLastDate As String = "tLastestDate="
    Private MycAdvancedDateOption As String = "tAdvancedDateOptions="

    ''' <summary>
    ''' Its value is one Y or N per non-null field, taken from that field's last flag.
    ''' </summary>
    Private MycLastDateArray As String = "tLastestDataInEachField="

    Private MycAdvanceFilter As String = "tAdvancedFilter="
    Private MycCompanyList As String = "tIDCompanyView="
    Private MycFunctionName As String = "tFunction="
    Private MycMacroName As String = "tMacroName="

    ''' <summary>
    ''' Largest Key among the topic groups found by the latest ConvertFieldageToArray call, and the
    ''' topic that first reached it; eCreateTable uses both to size and name the key columns.
    ''' </summary>
    Private eMaxNoOfKey As Integer = 0
    Private eMaxNoOfKey_TOPICID As String = ""

    ''' <summary>
    ''' Looked up by topic_id, its matching rows in order give CNAME, or ENAME in English, for the
    ''' key columns; when it is Nothing the default key names stay.
    ''' </summary>
    Public eColumn_spec As DataTable

    ''' <summary>
    ''' Compared with ENGLISH ignoring case; any other value picks CNAME and the KEY3 column name.
    ''' </summary>
    Public eLanguage As String = "TCHINESE"

    ''' <summary>
    ''' Written to the tFormatSetting line and passed to ExportToExcel; eExcelFormat becomes the
    ''' Excel helper's mFormatID and the tFormatExcel line.
    ''' </summary>
    Public eReportLayout As String = "0"
    Public eExcelFormat As String = "1"

    ''' <summary>
    ''' One exported field: Text becomes its column name, Value is listed in its topic's group,
    ''' TOPIC_ID groups consecutive fields, Key gives how many key columns its topic needs, and last
    ''' feeds the Y/N list.
    ''' </summary>
    Public Class ClassEField
        Public Text As String
        Public Value As String
        Public TOPIC_ID As String

        Public SqlType As String = "System.String"
        Public Key As Integer
        Public Frequency As String = ""
        Public last As Boolean = False

        ''' <summary>
        ''' Leaves SqlType as System.String and Key at 0.
        ''' </summary>
        Public Sub New()
            Text = Nothing
            Value = Nothing
            TOPIC_ID = Nothing
        End Sub

        ''' <summary>
        ''' mType is stored as a .NET type name, so "INT" gives SqlType "System.Int32" and a blank
        ''' or unknown code gives "System.String"; a Key of 2, when it is the largest, yields the
        ''' COID and MDATE key columns.
        ''' </summary>
        Public Sub New(ByVal mText As String, ByVal mValue As String, ByVal mTOPIC_ID As String, Optional ByVal mType As String = "CHAR", Optional ByVal mKey As Integer = 2, Optional ByVal mFrequency As String = "DAY")
            Text = mText
            Value = mValue
            TOPIC_ID = mTOPIC_ID
            SqlType = eGetDataType(Trim("" & mType)).ToString
            Key = mKey
            Frequency = mFrequency
        End Sub

        ''' <summary>
        ''' The object shows as its Text wherever it is turned into a string.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Text
        End Function

        ''' <summary>
        ''' Matching ignores case; LONG, FLOAT, DOLLAR and DOUBLE all map to Double, while DATE
        ''' stays a string.
        ''' </summary>
        Private Function eGetDataType(ByVal FieldDataType As String) As System.Type
            Select Case VB.UCase(FieldDataType)
                Case "CHAR"
                    Return Type.GetType("System.String")
                Case "DATE"
                    Return Type.GetType("System.String")
                Case "INT"
                    Return Type.GetType("System.Int32")
                Case "LONG"
                    Return Type.GetType("System.Double")
                Case "FLOAT"
                    Return Type.GetType("System.Double")
                Case "DOLLAR"
                    Return Type.GetType("System.Double")
                Case "DOUBLE"
                    Return Type.GetType("System.Double")
                Case Else
                    Return Type.GetType("System.String")
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Gives descending order by swapping the arguments, comparing without regard to case under the
    ''' current culture; ConvertFieldageToArray uses it so entries with a higher leading key come
    ''' first.
    ''' </summary>
    Public Class eReverserClass
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            Return New CaseInsensitiveComparer().Compare(y, x)

        End Function

    End Class

    Public eArrField() As ClassEField

    ''' <summary>
    ''' Holds the cell followed by ",Y" or ",N" for the lock flag, as written to the tLockIDDateCell
    ''' line; it stays blank until eCOID is set.
    ''' </summary>
    Public yfCOIDString As String = ""
    Dim yfCoidCell As String = ""
    Dim yfCOIDBoolean As Boolean = True

    ''' <summary>
    ''' Setting a blank or whitespace value is ignored and keeps the previous cell and flag.
    ''' Example: setting "B3" with bSetCode False stores cell "B3", flag False and yfCOIDString
    ''' "B3,N".
    ''' </summary>
    Public Property eCOID(Optional ByVal bSetCode As Boolean = True) As String
        Get
            Return yfCoidCell & ""
        End Get
        Set(ByVal Value As String)
            If Trim("" & Value) = "" Then Exit Property

            yfCOIDBoolean = bSetCode
            yfCoidCell = Value
            yfCOIDString = Trim(Value) & "," & IIf(bSetCode, "Y", "N")
        End Set
    End Property

    ''' <summary>
    ''' Restores every label to its declared value; GetRefreshString calls it first so each build
    ''' starts from these labels.
    ''' </summary>
    Private Sub GetCommentHeader()

        MycReportLayout = "tFormatSetting="
        MycQueryString = "tSearchString="
        MycFieldDataType = "tFieldType="
        MycFieldHeader = "tFieldName="
        MycCOID = "tLockIDDateCell="
        MycMacroName = "tMacroName="
        MycSortedColumn = "tRankingField="
        MycExcelFormat = "tFormatExcel="
        MycDateDescending = "tDescending="
        MycUseLastDate = "tLastestDate="
        MycAdvancedDateOption = "tAdvancedDateOptions="
        MycLastDateArray = "tLastestDataInEachField="
        MycCompanyList = "tIDCompanyView="
        MycFunctionName = "tFunction="
        MycAdvanceFilter = "tAdvancedFilter="

    End Sub

    ''' <summary>
    ''' Returns True only when ExportToExcel returns without throwing; an exception still propagates
    ''' after Close. A supplied eField replaces eArrField for this and later calls, while Nothing
    ''' keeps the current list.
    ''' </summary>
    Public Function WriteExcel(ByRef eMainTable As DataTable, Optional ByRef eField() As ClassExcel03RefreshString.ClassEField = Nothing) As Boolean
        Dim eSucceeded As Boolean = False
        ' The lock flag is copied before the cell checks and passed to ExportToExcel.
        Dim eLockBool As Boolean = yfCOIDBoolean
        Dim eRefreshString As String
        Dim eObj As ExcelUtilityClass = Nothing

        If Not eField Is Nothing Then
            eArrField = eField
        End If

        ' Built before the Excel helper is opened; an empty field list gives an empty string.
        eRefreshString = GetRefreshString()

        eObj = New ExcelUtilityClass()
        eObj.mFormatID = eExcelFormat
        eObj.Init()

        ' Cell checks run only when a cell is set. An invalid column shows an error, closes the
        ' helper and returns False without exporting.
        If eCOID <> "" Then
            'check cell position
            If Not (eObj.CheckExcelColumnNumber(eCOID())) Then
                MsgBox("E8030_ExcelCellSettingError in Excel03 to Excel", MsgBoxStyle.Critical)
                Try
                    eObj.Close()
                Catch

                End Try
                eObj = Nothing
                Exit Function
            End If
            ' The position is checked against the row count and the column count minus one only
            ' when bSetCode was True. The user may accept a corrected position through
            ' SetCellPosition and continue, or decline, which closes the helper and returns False.
            If yfCOIDBoolean Then
                If Not (eObj.CheckCellPosition(eCOID(), eMainTable.Rows.Count, eMainTable.Columns.Count - 1)) Then
                    If MsgBox("E8031_ExcelCellPositionError" & " in Excel03 to Excel", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        eObj.SetCellPosition(eCOID())
                    Else
                        Try
                            eObj.Close()
                        Catch

                        End Try
                        eObj = Nothing
                        Exit Function
                    End If
                End If
            End If
        End If

        With eObj
            ' The settings text is appended after whatever comment the helper already holds.
            .mComment = .mComment & eRefreshString & ""
        End With

        ' Close runs even when the export throws, so the cursor is restored.
        Try
            ' A blank cell goes through as an empty string; the macro name is trimmed here just as
            ' on the tMacroName line.
            If eCOID() <> "" Then
                'Export to Excel
                eObj.ExportToExcel(eMainTable, "", eCOID(), Trim(eMacroName), eReportLayout, eLockBool)
            Else
                'Export to Excel
                eObj.ExportToExcel(eMainTable, "", "", Trim(eMacroName), eReportLayout, eLockBool)
            End If

            eSucceeded = True
        Finally
            eObj.Close()
        End Try
        eObj = Nothing
        WriteExcel = eSucceeded
    End Function

    ''' <summary>
    ''' Returns an empty string when eArrField is Nothing or empty. Otherwise it builds fifteen
    ''' lines of label plus value, each but the last ending in ###, for example tFormatSetting=0###
    ''' then tFormatExcel=1### with the default settings. It also overwrites eQueryString and,
    ''' through ConvertFieldageToArray, eMaxNoOfKey.
    ''' </summary>
    Public Function GetRefreshString() As String
        Dim eRefreshString As String

        GetCommentHeader()

        If eArrField Is Nothing Then Return ""
        If eArrField.Length < 1 Then Return ""
        Dim eFieldArr As String() = ConvertFieldageToArray(eArrField)
        eQueryString = GenerateQueryStringSet(eFieldArr)
        Dim eDataTableInit As DataTable
        ' Key columns come first in this table, then one column per non-null field.
        eDataTableInit = eCreateTable(eMaxNoOfKey, eArrField)

        Dim eColumn As DataColumn
        Dim eCHeader As String = ""
        Dim eCDataType As String = ""
        ' Each caption and type name is followed by the delimiter, the last one included. For
        ' example, two keys and one text field with eColumn_spec unset give COID|||MDATE|||Amt|||
        ' here.
        For Each eColumn In eDataTableInit.Columns
            eCHeader = eCHeader & eColumn.Caption & eFieldDelimeter
            eCDataType = eCDataType & eColumn.DataType.ToString & eFieldDelimeter
        Next

        Dim mFieldLastDateString As String = ""
        ' Null fields are skipped, so this list can be shorter than eArrField; items are joined
        ' with no trailing delimiter, for example N|||Y.
        For Each eF As ClassEField In eArrField
            If Not eF Is Nothing Then
                With eF
                    If mFieldLastDateString <> "" Then
                        mFieldLastDateString = mFieldLastDateString & "" & eFieldDelimeter & ""
                    End If
                    If .last = False Then
                        mFieldLastDateString = mFieldLastDateString & "N"
                    Else
                        mFieldLastDateString = mFieldLastDateString & "Y"
                    End If
                End With
            End If
        Next

        ' Booleans become Y or N; the company list is written as given unless it is blank, and the
        ' macro line carries no trailing ###.
        eRefreshString = _
         "" & MycReportLayout & eReportLayout & "###" & vbNewLine _
        & "" & MycExcelFormat & eExcelFormat & "###" & vbNewLine _
        & "" & MycSortedColumn & eSortedColumn & "###" & vbNewLine _
        & "" & MycQueryString & eQueryString & "###" & vbNewLine _
        & "" & MycFieldDataType & eCDataType & "###" & vbNewLine _
        & "" & MycFieldHeader & eCHeader & "###" & vbNewLine _
        & "" & MycCOID & yfCOIDString & "###" & vbNewLine _
        & "" & MycDateDescending & IIf(eDateDescending, "Y", "N") & "###" & vbNewLine _
        & "" & MycUseLastDate & IIf(eUseLastDate, "Y", "N") & "###" & vbNewLine _
        & "" & MycAdvancedDateOption & IIf(eAdvancedDateOption, "Y", "N") & "###" & vbNewLine _
        & "" & MycLastDateArray & mFieldLastDateString & "###" & vbNewLine _
        & "" & MycAdvanceFilter & Trim(eAdvanceFilter) & "###" & vbNewLine _
        & "" & MycCompanyList & IIf(Trim("" & eCompanyList) = "", "", eCompanyList) & "###" & vbNewLine _
        & "" & MycFunctionName & eFunctionName & "###" & vbNewLine _
        & "" & MycMacroName & Trim(eMacroName) & ""

        GetRefreshString = "" & eRefreshString
    End Function

    ''' <summary>
    ''' Groups consecutive non-null fields by TOPIC_ID into entries of the form key|||first
    ''' index|||topic|||values, with the values separated by commas. A new group also starts when
    ''' the field's Value already appears as a substring of the current group's values. Example:
    ''' fields (T1,A,key 2), (T1,B) and (T2,C,key 3) at indexes 0 to 2 give 2|||0|||T1|||A,B, and
    ''' 3|||2|||T2|||C, and the descending sort puts the T2 entry first.
    ''' </summary>
    Public Function ConvertFieldageToArray(ByVal objArr() As ClassEField) As String()
        Dim vReturnArray() As String = Nothing
        Dim len As Integer
        Dim mISKey As Integer

        Dim c As Integer
        Dim mFieldString As String = ""
        Dim mTopicString As String = ""

        Dim mmTopicCount As Integer = 0
        Dim lastColumnKey As Integer = 0
        ' Reset on each call. It ends as the largest Key, with eMaxNoOfKey_TOPICID as the first
        ' topic that reached it, since only a strictly larger Key replaces them.
        eMaxNoOfKey = 0
        For c = 0 To objArr.Length - 1
            If objArr(c) Is Nothing Then
                'do nothing
            Else
                mISKey = InStr(mTopicString, objArr(c).Value)

                If objArr(c).TOPIC_ID <> mFieldString Or mISKey > 0 Then
                    ReDim Preserve vReturnArray(mmTopicCount)
                    ' Nothing is emitted when the first group opens, because mTopicString is still
                    ' empty; each earlier group is written out when the next one starts.
                    If mTopicString <> "" Then
                        vReturnArray(mmTopicCount) = (len.ToString() & eFieldDelimeter & lastColumnKey.ToString() & _
                        eFieldDelimeter & mFieldString & eFieldDelimeter & _
                        IIf(Mid(mTopicString, 1, 1) = ",", Mid(mTopicString, 1, mTopicString.Length - 1), mTopicString))

                        mmTopicCount = mmTopicCount + 1
                    End If
                    ' A group records the array index of its first field and that field's Key;
                    ' later fields in the group leave them unchanged.
                    lastColumnKey = c

                    mFieldString = objArr(c).TOPIC_ID
                    mTopicString = objArr(c).Value & ","
                    len = objArr(c).Key
                    If eMaxNoOfKey < len Then
                        eMaxNoOfKey = len
                        eMaxNoOfKey_TOPICID = mFieldString
                    End If
                Else
                    mTopicString = mTopicString & objArr(c).Value & ","
                End If
            End If
        Next
        ' The last group is written after the loop. If every element is Nothing, this still yields
        ' the single entry 0|||0||||||.
        ReDim Preserve vReturnArray(mmTopicCount)
        vReturnArray(mmTopicCount) = (len.ToString() & eFieldDelimeter & lastColumnKey.ToString() & _
             eFieldDelimeter & mFieldString & eFieldDelimeter & mTopicString)

        Dim reverse As New eReverserClass
        ' Sorting compares whole strings, so entries are ordered by their leading key text,
        ' highest first, and then by the rest.
        Array.Sort(vReturnArray, reverse)

        Return vReturnArray
    End Function

    ''' <summary>
    ''' Joins the entries with @@@ and no trailing separator; an empty array gives an empty string.
    ''' </summary>
    Public Function GenerateQueryStringSet(ByVal mFieldArray() As String) As String
        Dim SearchString As String = ""
        Dim Count As Integer
        For Count = 0 To mFieldArray.Length - 1
            SearchString &= mFieldArray(Count).ToString() & IIf(Count = mFieldArray.Length - 1, "", "@@@")
        Next
        Return (SearchString)
    End Function

    ''' <summary>
    ''' An mNoOfKey of 1 to 5 yields COID, MDATE, KEY3 (KEY3_E in English), KEY4 and KEY5 in that
    ''' order, and 0 yields no key columns. eAssignKeyFieldCaption may then rename them from
    ''' eColumn_spec, using eMaxNoOfKey and its topic rather than mNoOfKey. Each non-null field then
    ''' adds a column named by its Text, made unique against the columns already present.
    ''' </summary>
    Public Function eCreateTable(ByVal mNoOfKey As Integer, ByVal objArr() As ClassEField) As DataTable
        Dim eMTable As New DataTable()
        Dim eMColumn As DataColumn
        Dim mText As String

        Dim eColumn(mNoOfKey - 1) As DataColumn
        If mNoOfKey >= 1 Then
            eColumn(0) = New DataColumn("COID", Type.GetType("System.String"))
            eColumn(0).Caption = "COID"
        End If
        If mNoOfKey >= 2 Then
            eColumn(1) = New DataColumn("MDATE", Type.GetType("System.String"))
            eColumn(1).Caption = "MDATE"
        End If
        If mNoOfKey >= 3 Then
            If eLanguage.ToUpper() = "ENGLISH" Then
                eColumn(2) = New DataColumn("KEY3_E", Type.GetType("System.String"))
                eColumn(2).Caption = "KEY3_E"
            Else
                eColumn(2) = New DataColumn("KEY3", Type.GetType("System.String"))
                eColumn(2).Caption = "KEY3"
            End If
        End If
        If mNoOfKey >= 4 Then
            eColumn(3) = New DataColumn("KEY4", Type.GetType("System.String"))
            eColumn(3).Caption = "KEY4"
        End If
        If mNoOfKey >= 5 Then
            eColumn(4) = New DataColumn("KEY5", Type.GetType("System.String"))
            eColumn(4).Caption = "KEY5"
        End If
        eMTable.Columns.AddRange(eColumn)
        If Not eMTable Is Nothing Then eAssignKeyFieldCaption(eMaxNoOfKey, eMaxNoOfKey_TOPICID, eMTable.Columns, eMTable)


        For c As Integer = 0 To objArr.Length - 1
            If objArr(c) Is Nothing Then Continue For
            mText = objArr(c).Text
            ' SqlType normally holds a type name that Type.GetType resolves. When it does not, the
            ' value goes through eGetDataType, so a raw code such as INT still gives Int32 and
            ' anything unrecognised gives String.
            eMColumn = New DataColumn(mText, If(Type.GetType("" & objArr(c).SqlType), eGetDataType(objArr(c).SqlType)))
            ' The unique name serves as both caption and column name, so a second field with the
            ' text Amt becomes Amt_1.
            eMColumn.Caption = eGetUniqueColumnName(eMTable, mText)
            eMColumn.ColumnName = eMColumn.Caption
            eMTable.Columns.Add(eMColumn)
        Next

        eCreateTable = eMTable

    End Function

    ''' <summary>
    ''' Same mapping as the one inside ClassEField, but this one returns the type itself rather than
    ''' its name.
    ''' </summary>
    Private Function eGetDataType(ByVal FieldDataType As String) As System.Type
        Select Case VB.UCase(FieldDataType)
            Case "CHAR"
                Return Type.GetType("System.String")
            Case "DATE"
                Return Type.GetType("System.String")
            Case "INT"
                Return Type.GetType("System.Int32")
            Case "LONG"
                Return Type.GetType("System.Double")
            Case "FLOAT"
                Return Type.GetType("System.Double")
            Case "DOLLAR"
                Return Type.GetType("System.Double")
            Case "DOUBLE"
                Return Type.GetType("System.Double")
            Case Else
                Return Type.GetType("System.String")
        End Select
    End Function

    ''' <summary>
    ''' Returns mFieldName unchanged when no column has that name; the table itself is not modified.
    ''' </summary>
    Public Function eGetUniqueColumnName(ByRef mMainTable As DataTable, ByVal mFieldName As String) As String
        Dim mCount As Integer = 0

        ' Each match bumps the suffix, drops the previous one and starts the scan again, so a
        ' suffixed name anywhere in the table is found. With columns "Amt" and "Amt_1", "Amt"
        ' becomes "Amt_1" and then "Amt_2".
        For c As Integer = 0 To mMainTable.Columns.Count - 1
            If mMainTable.Columns(c).ColumnName = mFieldName Then
                mCount += 1
                mFieldName = mFieldName & "_" & mCount

                ' Subtraction binds before concatenation, so this removes the previous suffix:
                ' with mCount 2, Amt_1_2 loses _1 and becomes Amt_2.
                mFieldName = Replace(mFieldName, "_" & mCount - 1, "")
                c = -1
            End If
        Next
        Return mFieldName
    End Function

    'Globle variable that hold top id with no of key
    Friend eSortedColumn As String = ""
    ''' <summary>
    ''' Overwritten by GetRefreshString with the grouped field entries; eSortedColumn is written
    ''' unchanged to the tRankingField line.
    ''' </summary>
    Friend eQueryString As String = ""
    Friend eFieldHeader As String = ""
    Friend eFieldDataType As String = ""

    'Globle variable that hold advance filter
    Friend eAdvanceFilter As String = ""

    'Globle List that hold company
    Friend eCompanyList As String = ""
    ''' <summary>
    ''' Written to the tFunction line as is; eMacroName is trimmed wherever it is used.
    ''' </summary>
    Friend eFunctionName As String = ""
    Public eMacroName As String = ""

    ''' <summary>
    ''' Each of these becomes Y or N on its own line of the settings text.
    ''' </summary>
    Public eDateDescending As Boolean = True
    Public eUseLastDate As Boolean = False
    Public eAdvancedDateOption As Boolean = False

    ''' <summary>
    ''' Renames the first mNoOfKey columns in order from the eColumn_spec rows whose topic_id equals
    ''' mTOPICID, with row i naming column i. Always returns an empty string, and changes nothing
    ''' when eColumn_spec is Nothing.
    ''' </summary>
    Public Function eAssignKeyFieldCaption(ByVal mNoOfKey As Integer, ByVal mTOPICID As String, ByRef mColumn As DataColumnCollection, ByVal mMTable As DataTable) As String
        If eColumn_spec Is Nothing Then Return ""

        Dim eDRow As DataRow() = eColumn_spec.Select("topic_id= '" & mTOPICID & "'")

        Dim count As Integer = 0
        Dim mHeader As String = ""
        Dim mFieldName As String = ""

        ' Any exception in a block sends it to the fallback name, for example a missing row, a
        ' DBNull name or a name already used by another column. Example: with one matching row
        ' named Code and three keys, the columns become Code, Code_0 and Code_1.
        If mNoOfKey >= 1 Then 'first key
            Try
                mFieldName = eDRow(0)("CNAME")
                If eLanguage.ToUpper() = "ENGLISH" Then
                    mFieldName = eDRow(0)("ENAME")
                End If
                mColumn(0).Caption = mFieldName
                mColumn(0).ColumnName = mFieldName
            Catch ee As Exception
                ' When the row is missing, the column takes the previous name plus "_" and count,
                ' which starts at 0 and goes up by one after each such name.
                mColumn(0).Caption = mFieldName & "_" & count
                mColumn(0).ColumnName = mFieldName & "_" & count
                count = count + 1
            End Try
        End If
        ' Later keys repeat the same pattern, and each fallback builds on the last name read, so a
        ' gap in the rows reuses the name before it with a new suffix.
        If mNoOfKey >= 2 Then
            Try
                mFieldName = eDRow(1)("CNAME")
                If eLanguage.ToUpper() = "ENGLISH" Then
                    mFieldName = eDRow(1)("ENAME")
                End If
                mColumn(1).Caption = mFieldName
                mColumn(1).ColumnName = mFieldName
            Catch ee As Exception
                mColumn(1).Caption = mFieldName & "_" & count
                mColumn(1).ColumnName = mFieldName & "_" & count
                count = count + 1
            End Try
        End If
        If mNoOfKey >= 3 Then
            Try
                mFieldName = eDRow(2)("CNAME")
                If eLanguage.ToUpper() = "ENGLISH" Then
                    mFieldName = eDRow(2)("ENAME")
                End If
                mColumn(2).Caption = mFieldName
                mColumn(2).ColumnName = mFieldName
            Catch ee As Exception
                mColumn(2).Caption = mFieldName & "_" & count
                mColumn(2).ColumnName = mFieldName & "_" & count
                count = count + 1
            End Try
        End If
        If mNoOfKey >= 4 Then
            Try
                mFieldName = eDRow(3)("CNAME")
                If eLanguage.ToUpper() = "ENGLISH" Then
                    mFieldName = eDRow(3)("ENAME")
                End If
                mColumn(3).Caption = mFieldName
                mColumn(3).ColumnName = mFieldName
            Catch ee As Exception
                mColumn(3).Caption = mFieldName & "_" & count
                mColumn(3).ColumnName = mFieldName & "_" & count
                count = count + 1
            End Try
        End If
        If mNoOfKey >= 5 Then
            Try
                mFieldName = eDRow(4)("CNAME")
                If eLanguage.ToUpper() = "ENGLISH" Then
                    mFieldName = eDRow(4)("ENAME")
                End If
                mColumn(4).Caption = mFieldName
                mColumn(4).ColumnName = mFieldName
            Catch ee As Exception
                mColumn(4).Caption = mFieldName & "_" & count
                mColumn(4).ColumnName = mFieldName & "_" & count
                count = count + 1
            End Try
        End If
        Return mHeader
    End Function

End Class
