' Keeps the program's shared settings in public fields and supplies the helpers the rest of the
' code calls for database work, an XML settings file, Vietnamese text conversion, window titles,
' processes and menu permissions. LoadApp fills the fields from the settings file, creating it
' from a fixed template first if absent, and SQLOpenConn then uses those fields to open glbConn to
' SQL Server or to an Access file. The SQL helpers share glbConn, glbCommand, glbDataAdapter,
' glbBuilder and the strSQL buffer, so each call changes state the next one reads. Most helpers
' catch their own errors, report them through ErrHandle's modal form and return a neutral value
' such as Nothing, 0 or "". insertMenu mirrors a form's menu tree into SYSAPPMENU and then
' rebuilds the user and group permission rows from it.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Xml
Imports Microsoft.Win32
''' <summary>
''' Every member is an instance member, so the settings loaded by LoadApp and the connection opened
''' by SQLOpenConn live in the instance that ran them, and the SQL helpers of that same instance
''' read them.
''' </summary>
Public Class clsMyApp

    Public glbDBVersion As Long = 26
    Public lastUpdate As String = "15/05/2011"
    Public glbVanAccount_cancel As Boolean = False

    Public Const ThoiGianLayPhanHoi As Integer = 600
    Public Const ThoiGianLayPhanHoi_Lan2 As Integer = 600
    Public Const SoLanLayPhanHoi As Integer = 99

    Public glbSoLanTuDongLayPhanHoi As Long = 0
    Public IsHoiDongLayPH_TuDong As Boolean = False
    Public IsInfoList_Show As Boolean = False
    Public isHoiDeTiepTuc As Boolean

    Public ROW_HEIGHT_GRID As Long = 17

    Public ActionCode_DANG_NHAP As String = "DANG_NHAP"
    Public ActionCode_DANG_XUAT As String = "DANG_XUAT"

    Public ActionCode_SUA_TK_NHAP As String = "SUA_TK_NHAP"
    Public ActionCode_SUA_TK_XUAT As String = "SUA_TK_XUAT"

    Public ActionCode_THEM_TK_NHAP As String = "THEM_TK_NHAP"
    Public ActionCode_THEM_TK_XUAT As String = "THEM_TK_XUAT"

    Public ActionCode_XOA_TK_NHAP As String = "XOA_TK_NHAP"
    Public ActionCode_XOA_TK_XUAT As String = "XOA_TK_XUAT"

    ''' <summary>
    ''' LoadApp overwrites the company, customs and contact values here, and glbVanUser, from the
    ''' settings file, so these literals matter only before LoadApp runs or when it fails;
    ''' Key_MaLHN, Key_MaLHX, the _ToKhai pair and glbVanPassword are not read from the file in this
    ''' class and keep their literals.
    ''' </summary>
    Public Key_MADNCurr As String = "0100000000"
    Public Key_TenDNCurr As String = "Công ty Mẫu"
    Public Key_MaDN As String = "0100000000"
    Public Key_TenDN As String = "Công ty Mẫu"
    Public Key_MaLHN As String = "NKD01"
    Public Key_MaLHX As String = "XKD01"
    ''' <summary>
    ''' getCucHQ falls back to this code when it is given no declaration ID; LoadApp copies Key_MaHQ
    ''' into it, so the pair always starts equal at load.
    ''' </summary>
    Public Key_MaHQCurr As String = "E03E"
    Public Key_TenHQCurr As String = "E03E"
    Public Key_MaHQ As String = "E03E"
    Public Key_TenHQ As String = "E03E"
    Public Key_MaHQ_ToKhai As String = "E03E"
    Public Key_TenHQ_ToKhai As String = "E03E"
    Public glbVanUser As String = "0100000000"
    Public glbVanPassword As String = ""
    Public Key_DiaChiDNGC As String = "123 Đường Mẫu, Hà nội"
    Public Key_DTFAXDNGC As String = "Tel: 0430000000; Fax: 0430000001"
    Public Key_DiaChiDNGCCurr As String = "123 Đường Mẫu, Hà nội"
    Public Key_DTFAXDNGCCurr As String = "Tel: 0430000000; Fax: 0430000001"
    Public Key_DT_NLH As String = "0912345678"
    Public Key_NguoiLH As String = "Nguyen Van A"
    Public Key_EMail As String = "abc@xyz.example"
    Public Key_LaDaiLy As String = "0"

    Public glbLamTron As Integer = 8
    Public glbLamTronVND As Integer = 0

    Public Reg_Key_Hive As RegistryHive = RegistryHive.LocalMachine
    Public Reg_Key_LocalMachine As RegistryHive = RegistryHive.LocalMachine
    Public Reg_Key_Haiquan As String = "haiquan"
    Public Reg_Key_Login As String = "login"
    Public Reg_Key_UserInfo As String = "UserInfo"
    Public Reg_Key_Backup As String = "Backup"
    Public Reg_Key_DialUp As String = "DialUp"
    Public Reg_Key_Proxy As String = "Proxy"
    Public Reg_Key_Auto As String = "Auto"
    Public Reg_Key_ECUSVAR As String = "ECUSVAR"
    Public Reg_Key_NhapHang As String = "NhapHang"
    Public Reg_Key_SendError As String = "SendError"

    ''' <summary>
    ''' LoadApp sets both from the BackUp node, using "7" and "1" when the node is blank.
    ''' </summary>
    Public Key_KhoangThoiGianBackup As String
    Public Key_NhacNhoBackup As String

    ''' <summary>
    ''' SQLOpenConn assigns either a SqlClient connection made by the provider factory or an
    ''' OleDbConnection; the base type lets every SQL helper work with both.
    ''' </summary>
    Public glbConn As DbConnection 'Ket noi den CSDL
    Public glbIsConnnected As Boolean = False
    Public glbDataAdapter As DbDataAdapter
    ''' <summary>
    ''' SQLExecuteSQL and SQLExecuteScalar replace this command on each call, while SQLOpenDataSet
    ''' and SQLUpdateDataset only change its text, so one of the first two must have run at least
    ''' once. SQLOpenConn does that on the SQL Server path through its date-format statement; the
    ''' Access path does not.
    ''' </summary>
    Public glbCommand As DbCommand
    Public glbBuilder As DbCommandBuilder
    Public glbType As DbType

    Public glbVersion As String = "2.0"

    Public gsIsProxy As String
    Public gsProxyAdd As String
    Public gsProxyPort As String
    Public gsProxyUser As String
    Public gsProxyPassWord As String

    Public glbUser As String

    Public glbPassword As String
    Public glbDatabaseName As String
    Public glbDatabaseUser As String
    Public glbDatabasePassword As String
    Public glbDatabaseServer As String

    'Cac tham so ket noi
    Public glbSessionID As String
    ''' <summary>
    ''' Chosen by LoadApp from the cboMDS node: "0" gives False and SQL Server; any other value,
    ''' including the template's "1" or a missing node read as "", gives True and the Access file.
    ''' LogUser and insertMenu also switch their SQL dialect on it.
    ''' </summary>
    Public isAccess As Boolean
    Public glbDatabaseFile As String
    Public glbDatabaseUserAccess As String
    Public glbDatabasePasswordAccess As String
    Public glbQueueOrTT As String

    Public glbIPServer As String

    Public glbEmailAuto As String
    Public glbIsEmailAuto As String
    Public glbIsMobileAuto As String
    Public glbMobileAuto As String
    Public glbTimeIntervalAuto As String

    ''' <summary>
    ''' Shared buffer for built statements. LogUser, insertMenu, CheckMenu, GetMenuID, the two
    ''' permission updaters and CheckTable all write to it, so after any of those calls it holds
    ''' whatever statement was built last.
    ''' </summary>
    Public strSQL As String
    ''' <summary>
    ''' Set by checkFont from the system caption and status fonts and read by SetTitleFont and
    ''' SetToolTipFont: with a Unicode flag False the text is converted with FontUnicode2TCVN, and
    ''' with both title flags True titles have their diacritics removed instead.
    ''' </summary>
    Public glbIsFontUnicodeTCVN3_FormTitle As Boolean = False
    Public glbIsFontUnicodeTCVN3_ToolTip As Boolean = False
    Public glbIsFontUnicode_FormTitle As Boolean = True
    Public glbIsFontUnicode_ToolTip As Boolean = True

    ''' <summary>
    ''' Taken from the working directory when the instance is created, not from the executable's
    ''' folder, so the settings file, the default database file and the help file are all looked up
    ''' relative to wherever the process was started.
    ''' </summary>
    Public AppStartupPath As String = System.Environment.CurrentDirectory
    ''' <summary>
    ''' LoadApp uses this as the database server when the DBServerName node is empty.
    ''' </summary>
    Public glbComputerName As String = Environ("COMPUTERNAME")
    Public glbDateStartUse As String
    Public APP_NAME As String = "TVAN"

    Public FILE_NAME_AUTO_UPDATE_DEPLOY As String = "ECUSK2NETUpdateAuto.exe"
    Public FILE_NAME_AUTO_UPDATE_LISTENER As String = "ECUSK2NETUpdater.exe"


    ''' <summary>
    ''' The members count up from 1, so NumericType is 2, DateType 3 and NumericType0 4; XMLData
    ''' picks its formatting by these values.
    ''' </summary>
    Public Enum MyDataType
        'Must add to schema XML file too
        StringType = 1
        NumericType
        DateType
        NumericType0
    End Enum

    ''' <summary>
    ''' StringToDate reads this only for where YYYY, MM and DD start: positions 0, 5 and 8. IndexOf
    ''' finds the first MM, the month, so the later MM of the time part is never used.
    ''' </summary>
    Public Const MsgDateFormat As String = "YYYY-MM-DD HH:MM:SS"
    Public EXEName As String = "ECUSK2NET.vshost"
    Public ProductKey As String


    ''' <summary>
    ''' Declared without a type, so it is an Object; every path is built as AppStartupPath &amp; "\"
    ''' &amp; CONFIG_FILE. The node prefixes below end in "/" so callers append one element name to
    ''' form an XPath.
    ''' </summary>
    Public CONFIG_FILE = "ETAXNET.CONFIG"
    Public CONFIG_NODE_Haiquan As String = "Root/HaiQuan/"
    Public CONFIG_NODE_Login As String = "Root/Login/"
    Public CONFIG_NODE_UserInfo As String = "Root/UserInfo/"
    Public CONFIG_NODE_Backup As String = "Root/BackUp/"
    Public CONFIG_NODE_DialUp As String = "Root/DialUp/"
    Public CONFIG_NODE_Proxy As String = "Root/Proxy/"
    Public CONFIG_NODE_Auto As String = "Root/Auto/"
    Public CONFIG_NODE_ECUSVAR As String = "Root/ECUSVAR/"
    Public CONFIG_NODE_NhapHang As String = "Root/NhapHang/"
    Public CONFIG_NODE_Key As String = "Root/Key/"

    ''' <summary>
    ''' Passed to clsMaHoa.GiaiMa when SQLOpenConn turns the stored glbDatabasePassword back into
    ''' the password it sends.
    ''' </summary>
    Public Key_MaHoa As String = "ENCRYPTION_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Field initializers run in declaration order, so this relies on AppStartupPath being declared
    ''' above it; declared later, it would still be Nothing here and the path would be just
    ''' "\Help.chm".
    ''' </summary>
    Public glbHelp_Full_Path As String = AppStartupPath & "\Help.chm"
    ''' <summary>
    ''' Names of forms whose titles SetTitleFont has already converted, keyed by the form name, so a
    ''' form shown again is not converted a second time unless the caller asks.
    ''' </summary>
    Private ArrForm As New Collection
    Public ATTACH_FILE_FILTER_PIC As String = "TIF, JPG|*.TIF;*JPG| TIF|*.TIF|JPG|*.JPG"
    Public IsError_IPAddress As Boolean = False
    Public MaxTotalSize As Long = 2
    Public IsToKhai_OK As Boolean
    Public glbKieuPhanBo As Integer

    ''' <summary>
    ''' Builds the connection from the fields LoadApp filled and leaves it open in glbConn for all
    ''' later SQL helpers. SQL Server gets a SqlClient connection with the password decrypted
    ''' through clsMaHoa; Access gets a Jet OLE DB connection to glbDatabaseFile. Returns True when
    ''' Open succeeds and sets glbIsConnnected to match; on any failure it shows the connection
    ''' string with its password masked, reports through ErrHandle and returns False.
    ''' </summary>
    Public Function SQLOpenConn() As Boolean
        Dim connstr As String = ""
        Try
            If Not isAccess Then
                connstr = "User ID=" & glbDatabaseUser & ";Password =" & clsMaHoa.GiaiMa(glbDatabasePassword, Key_MaHoa) & ";database=" & glbDatabaseName & ";server=" & glbDatabaseServer & ";Connection Reset=FALSE"

                'them dong lenh nay vao de ket noi truc tiep den CSDL tren may tinh
                connstr = "server=" & glbDatabaseServer & ";User ID=" & glbDatabaseUser & ";Password =" & clsMaHoa.GiaiMa(glbDatabasePassword, Key_MaHoa) & ";database=" & glbDatabaseName & ";Connection Reset=FALSE"

                ' Created through the provider factory so glbConn stays typed as DbConnection and
                ' the rest of the class needs no SqlClient types.
                Dim dataFactory As DbProviderFactory = DbProviderFactories.GetFactory("System.Data.SqlClient")

                glbConn = dataFactory.CreateConnection
                glbConn.ConnectionString = connstr
            Else

                ' LoadApp stores this bare name when the setting is blank; only that exact name is
                ' rooted under AppStartupPath, and any other value is used as written, relative or
                ' absolute.
                If glbDatabaseFile = "ECUSK2NET.mdb" Then
                    glbDatabaseFile = AppStartupPath & "\ECUSK2NET.mdb"
                End If

                glbConn = New OleDbConnection
                'sua lai dung duong dan 

                glbConn.ConnectionString = "Provider = Microsoft.Jet.OleDB.4.0;Data Source =" & glbDatabaseFile & ";Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER"

            End If
            glbConn.Open()
            glbIsConnnected = True
            ' Makes SQL Server read date literals as year-month-day, the order
            ' StrDateDDMMYYYYToStrDateYYYYMMDD produces; it is also the call that first creates
            ' glbCommand on this path.
            If Not isAccess Then SQLExecuteSQL("Set dateformat  ymd ")
            Return True
        Catch ex As Exception
            ' The inner Try keeps a failure in the error display itself from escaping, so the
            ' function still returns False.
            Try
                glbIsConnnected = False
                ' The pattern replaces everything after "Password =" up to the next semicolon. On
                ' the Access path connstr is never assigned, so this box shows an empty message.
                MsgBox(System.Text.RegularExpressions.Regex.Replace(connstr, "Password =[^;]*", "Password =***"), MsgBoxStyle.OkOnly)
                ErrHandle(ex, "SQLOpenConn")
            Catch exc As Exception

            End Try
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes the changed rows of one DataTable back through the shared adapter, with the command
    ''' builder generating INSERT, UPDATE and DELETE from SQLString, which must select the table's
    ''' columns including its key. Returns the number of rows the adapter reports as updated, or 0
    ''' after an error has been reported, so a caller cannot tell a failure from a dataset with no
    ''' changes.
    ''' </summary>
    Public Function SQLUpdateDataset(ByVal SQLString As String, ByVal tableName As String, ByVal myDataSet As DataSet) As Integer
        Try
            ' This method and SQLOpenDataSet reuse glbCommand, glbDataAdapter and glbBuilder.
            ' SQLExecuteSQL and SQLExecuteScalar create glbCommand; the adapter and the builder
            ' are never created in this class and must be set before the first call.
            glbBuilder.Dispose()
            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand
            ' Binding the builder to the adapter is what makes it supply the adapter's insert,
            ' update and delete commands from the select text set just above.
            glbBuilder.DataAdapter = glbDataAdapter
            ' OverwriteChanges makes the generated UPDATE and DELETE match rows by key only, so a
            ' row changed elsewhere since it was read is overwritten instead of raising a
            ' concurrency error.
            glbBuilder.ConflictOption = ConflictOption.OverwriteChanges
            ' Square brackets around generated names let table and column names that contain
            ' spaces or reserved words work on both SQL Server and Access.
            glbBuilder.QuotePrefix = "["
            glbBuilder.QuoteSuffix = "]"

            Return glbDataAdapter.Update(myDataSet, tableName)

        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLUpdateDataset")
            Catch exc As Exception

            End Try
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Runs a select through the shared command and adapter and returns a new DataSet holding one
    ''' table named tableName. On failure it returns Nothing after ErrHandle, so callers that go
    ''' straight to Tables must handle that; SQLOpenDataTable, SQLOpenDataRow and SQLGetLastID do it
    ''' by catching the resulting exception.
    ''' </summary>
    Public Function SQLOpenDataSet(ByVal SQLString As String, ByVal tableName As String) As DataSet

        Dim myDataSet As New DataSet
        Try

            glbCommand.CommandText = SQLString
            glbCommand.Connection = glbConn
            glbDataAdapter.SelectCommand = glbCommand

            glbDataAdapter.Fill(myDataSet, tableName)
            Return myDataSet

        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataSet")
            Catch exc As Exception

            End Try
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Runs one statement that returns no rows on a fresh command from glbConn. The parameter hides
    ''' the class field of the same name, so this method never changes that field. On error the
    ''' statement text goes to the error log before the dialog, and nothing is rethrown, so callers
    ''' such as insertMenu carry on with their next statement.
    ''' </summary>
    Public Sub SQLExecuteSQL(ByVal strSQL As String)
        Try
            glbCommand = glbConn.CreateCommand
            glbCommand.CommandText = strSQL
            glbCommand.ExecuteNonQuery()
        Catch ex As Exception
            Try
                ErrorLog.WriteToErrorLog(strSQL, "SQL", "Loi SQL")
                ErrHandle(ex, "SQLExecuteSQL")
            Catch exc As Exception

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first column of the first row as an Object, or Nothing when the query gives no
    ''' rows or fails; callers that assign the result to a Long, as CheckMenu and GetMenuID do, get
    ''' 0 for Nothing.
    ''' </summary>
    Public Function SQLExecuteScalar(ByVal strSQL As String)
        Try
            glbCommand = glbConn.CreateCommand
            glbCommand.CommandText = strSQL
            Return glbCommand.ExecuteScalar()
        Catch ex As Exception
            Try
                ' On failure the statement is logged in the third argument with an empty message,
                ' unlike SQLExecuteSQL, before the dialog shows.
                ErrorLog.WriteToErrorLog("", "SQL", strSQL)
                ErrHandle(ex, "SQLExecuteScalar")
            Catch exc As Exception

            End Try
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example it's
    ''' becomes it''s. A Nothing value throws inside, which is reported and gives "".
    ''' </summary>
    Public Function SQLStdString(ByVal sqlValue As String) As String
        Try
            Return sqlValue.Replace("'", "''")
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLStdString")
            Catch exc As Exception

            End Try
            Return String.Empty
        End Try

    End Function
    Public Function SQLGetLastID(ByVal tableName As String) As Long
        Dim myDataSet As DataSet
        Try
            myDataSet = SQLOpenDataSet("SELECT @@IDENTITY as ID ", tableName)
            If myDataSet.Tables(tableName).Rows.Count > 0 Then
                Return myDataSet.Tables(tableName).Rows(0).Item("ID")
            Else
                Return 0
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLGetLastID")
            Catch exc As Exception

            End Try
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the named table from SQLOpenDataSet, or Nothing after an error; a query with no rows
    ''' still returns a table, just an empty one.
    ''' </summary>
    Public Function SQLOpenDataTable(ByVal SQLString As String, ByVal tableName As String) As DataTable
        Dim myDataSet As DataSet
        Try
            myDataSet = SQLOpenDataSet(SQLString, tableName)
            Return myDataSet.Tables(tableName)
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch exc As Exception

            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns only the first row, Nothing when the query yields no rows, and Nothing after a
    ''' reported error, so callers cannot tell the two apart.
    ''' </summary>
    Public Function SQLOpenDataRow(ByVal SQLString As String, ByVal tableName As String) As DataRow
        Dim myDataSet As DataSet
        Try
            myDataSet = SQLOpenDataSet(SQLString, tableName)
            If myDataSet.Tables(tableName).Rows.Count > 0 Then
                Return myDataSet.Tables(tableName).Rows(0)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataRow")
            Catch exc As Exception

            End Try
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts one character at a time: each character found in the first table is replaced by the
    ''' character at the same position in the second, the Unicode Vietnamese letters, and any other
    ''' character is copied unchanged. Where a character occurs more than once in the first table,
    ''' IndexOf always takes its first position. A Nothing or empty input returns "", since VB
    ''' compares Nothing equal to "".
    ''' </summary>
    Function FontTCVN2Unicode(ByVal Data As String) As String
        Try

            If Data = "" Then
                Return ""
            Else
                Dim st As New System.Text.StringBuilder(Data.Length)
                Dim i As Integer
                Dim index As Integer

                For i = 0 To Data.Length - 1
                    index = ("¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(173) _
                    & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§").IndexOf(Data.Chars(i))
                    If index >= 0 Then
                        st.Append("áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ".Chars(index))

                    Else
                        st.Append(Data.Chars(i))
                    End If
                Next

                Return st.ToString
            End If

        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch exc As Exception

            End Try
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' The reverse of FontTCVN2Unicode: each Unicode Vietnamese letter found in the first table
    ''' becomes the character at the same position in the second, and everything else is copied.
    ''' SetTitleFont and SetToolTipFont use it when checkFont has cleared the Unicode flag.
    ''' </summary>
    Function FontUnicode2TCVN(ByVal Data As String) As String

        Try
            If Data = "" Then
                Return ""
            Else
                Dim st As New System.Text.StringBuilder(Data.Length)
                Dim i As Integer
                Dim index As Integer
                For i = 0 To Data.Length - 1
                    index = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ".IndexOf(Data.Chars(i))
                    If index >= 0 Then
                        st.Append(("¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(173) _
                        & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§§").Chars(index))
                    Else
                        st.Append(Data.Chars(i))
                    End If
                Next
                Return st.ToString()
            End If

        Catch ex As Exception
            Try
                ErrHandle(ex, "SQLOpenDataTable")
            Catch exc As Exception

            End Try
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Removes Vietnamese diacritics by the same positional lookup, mapping each accented letter to
    ''' its base letter, so for example Việt becomes Viet. Unlike the two other converters it
    ''' returns Nothing on an error without reporting it.
    ''' </summary>
    Function FontUnicode2Unsigned(ByVal Data As String) As String

        Try
            If Data = "" Then
                Return ""
            Else
                Dim st As New System.Text.StringBuilder(Data.Length)
                Dim i As Integer
                Dim index As Integer
                For i = 0 To Data.Length - 1
                    index = "áàảãạăắằẳẵặâấầẩẫậéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđÁÀẢÃẠĂẮẰẲẴẶÂẤẦẨẪẬÉÈẺẼẸÊẾỀỂỄỆÍÌỈĨỊÓÒỎÕỌÔỐỒỔỖỘƠỚỜỞỠỢÚÙỦŨỤƯỨỪỬỮỰÝỲỶỸỴĐÐ".IndexOf(Data.Chars(i))
                    If index >= 0 Then
                        st.Append("aaaaaaaaaaaaaaaaaeeeeeeeeeeeiiiiiooooooooooooooooouuuuuuuuuuuyyyyydAAAAAAAAAAAAAAAAAEEEEEEEEEEEIIIIIOOOOOOOOOOOOOOOOOUUUUUUUUUUUYYYYYDD".Chars(index))
                    Else
                        st.Append(Data.Chars(i))
                    End If
                Next
                Return st.ToString()
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Adds one SYSACTIONLOG row stamped with the database clock: getdate() and N'' Unicode
    ''' literals on SQL Server, now and plain literals on Access. Every value has its single quotes
    ''' doubled, and the statement is left in the shared strSQL.
    ''' </summary>
    Public Sub LogUser(ByVal ActionCode As String, ByVal UserName As String, ByVal Description As String, ByVal SessionID As String)
        Try
            If Not isAccess Then
                strSQL = "Insert into SYSACTIONLOG(ActionCode,Username,ActionTime,Description,SessionID) Values(N'" & _
                Replace(ActionCode, "'", "''") & "',N'" & _
                 Replace(UserName, "'", "''") & "',getdate(),N'" & _
                 Replace(Description, "'", "''") & "',N'" & _
                 Replace(SessionID, "'", "''") & "')"
            Else
                strSQL = "Insert into SYSACTIONLOG(ActionCode,Username,ActionTime,Description,SessionID) Values('" & _
                Replace(ActionCode, "'", "''") & "','" & _
                 Replace(UserName, "'", "''") & "',now,'" & _
                 Replace(Description, "'", "''") & "','" & _
                 Replace(SessionID, "'", "''") & "')"
            End If

            SQLExecuteSQL(strSQL)

        Catch ex As Exception
            Try
                ErrHandle(ex, "LogUser")
            Catch exc As Exception

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Logs the exception with its stack trace before building the form, so the record exists even
    ''' if the form fails, then shows it in a modal frmErrHandle. It has no Try of its own; callers
    ''' wrap it in an inner Try so a failure here cannot escape their Catch.
    ''' </summary>
    Sub ErrHandle(ByVal ex As System.Exception, ByVal title As String, Optional ByVal msgError As String = "")
        ErrorLog.WriteToErrorLog(msgError + vbCrLf + ex.Message, ex.StackTrace, title)
        Dim frm As New frmErrHandle
        frm.ex = ex
        frm.msgError = msgError
        ' This switches title conversion on for the error form only.
        Dim isFontUnicode As Boolean = glbIsFontUnicode_FormTitle
        glbIsFontUnicode_FormTitle = False
        SetTitleFont(frm)
        ' Restoring the flag right away keeps every other form's title governed by checkFont's
        ' result.
        glbIsFontUnicode_FormTitle = isFontUnicode
        ' The dialog blocks the caller until it is closed, so each helper's fallback value is
        ' returned only after the user dismisses it.
        frm.ShowDialog()
    End Sub
    ''' <summary>
    ''' Copies the company and contact fields into existing UserInfo nodes of the settings file and
    ''' saves it; writeToFileConfig skips missing nodes, so only names present in the file are
    ''' stored. glbDateStartUse must already be set, as LoadApp does, because Trim on Nothing throws
    ''' and the catch then skips the save. A save while the start date is blank records the current
    ''' date there as dd/MM/yyyy.
    ''' </summary>
    Public Sub SaveThongTinDN()
        Try
            Dim oXMLFrom As New XmlDocument

            createFileConfigIfNotExists()
            oXMLFrom.Load(AppStartupPath & "\" & CONFIG_FILE)

            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_MADNCurr", Key_MADNCurr)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_TenDNCurr", Key_TenDNCurr)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_MADN", Key_MaDN)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_TenDN", Key_TenDN)

            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DiaChiDNGCCurr", Key_DiaChiDNGCCurr)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DTFAXDNGCCurr", Key_DTFAXDNGCCurr)

            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DiaChiDNGC", Key_DiaChiDNGC)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DTFAXDNGC", Key_DTFAXDNGC)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "EMail", Key_EMail)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DT_NLH", Key_DT_NLH)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "NguoiLH", Key_NguoiLH)
            writeToFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "LaDaiLy", Key_LaDaiLy)
            If glbDateStartUse.Trim = "" Then
                writeToFileConfig(oXMLFrom, CONFIG_NODE_Backup & "DateStartUse", Format(Now, "dd/MM/yyyy"))
            End If
            oXMLFrom.Save(AppStartupPath & "\" & CONFIG_FILE)
        Catch ex As Exception
            Try
                ErrHandle(ex, "SaveThongTinDN")
            Catch exc As Exception

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Reads every setting from the file into the fields, creating the file from CreateEUCSConfig's
    ''' template when absent; readFormFileConfig returns "" for a missing node, so older files
    ''' simply yield blanks. The Curr values fall back to their plain counterparts, and the database
    ''' name, server, user and program user get defaults through checkEmtySetDefault. Must run
    ''' before SQLOpenConn, which needs isAccess and the database fields, and before SaveThongTinDN.
    ''' </summary>
    Public Sub LoadApp()
        Try
            Dim oXMLFrom As New XmlDocument

            createFileConfigIfNotExists()
            oXMLFrom.Load(AppStartupPath & "\" & CONFIG_FILE)

            Key_MaHQ = readFormFileConfig(oXMLFrom, CONFIG_NODE_Haiquan & "MaHQ")
            Key_TenHQ = readFormFileConfig(oXMLFrom, CONFIG_NODE_Haiquan & "TenHQ")

            Key_MaHQCurr = Key_MaHQ
            Key_TenHQCurr = Key_TenHQ

            glbVanUser = readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "VanUserName")
            Key_MADNCurr = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_MADNCurr")
            Key_TenDNCurr = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_TenDNCurr")
            Key_MaDN = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_MADN")
            Key_TenDN = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "Key_TenDN")
            ' Blank current values fall back to the saved company values, so a file without the
            ' Curr nodes behaves like one where both were saved the same.
            If Key_MADNCurr = "" Then Key_MADNCurr = Key_MaDN
            If Key_TenDNCurr = "" Then Key_TenDNCurr = Key_TenDN

            Key_DiaChiDNGCCurr = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DiaChiDNGCCurr")
            Key_DTFAXDNGCCurr = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DTFAXDNGCCurr")

            Key_DiaChiDNGC = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DiaChiDNGC")
            Key_DTFAXDNGC = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DTFAXDNGC")
            If Key_DiaChiDNGCCurr = "" Then Key_DiaChiDNGCCurr = Key_DiaChiDNGC
            If Key_DTFAXDNGCCurr = "" Then Key_DTFAXDNGCCurr = Key_DTFAXDNGC


            Key_EMail = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "EMail")
            Key_DT_NLH = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "DT_NLH")
            Key_NguoiLH = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "NguoiLH")
            Key_LaDaiLy = readFormFileConfig(oXMLFrom, CONFIG_NODE_UserInfo & "LaDaiLy")

            glbDatabaseName = checkEmtySetDefault(readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "DataBaseName"), "TVAN")
            glbDatabaseServer = checkEmtySetDefault(readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "DBServerName"), glbComputerName)
            glbDatabaseUser = checkEmtySetDefault(readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "UserID"), "sa")
            glbUser = checkEmtySetDefault(readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "gsUserName"), "Root")

            glbDatabaseFile = readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "txtFileAccess")
            glbDatabasePassword = readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "txtDatabasePassword")
            ' The bare file name is rooted under AppStartupPath later, by SQLOpenConn.
            If glbDatabaseFile = "" Then
                glbDatabaseFile = "ECUSK2NET.mdb"
            End If

            ' IIf evaluates both branches, so the node is read twice; Trim applies only to the
            ' blank test, so a non-blank value keeps any surrounding spaces.
            Key_KhoangThoiGianBackup = IIf(Trim(readFormFileConfig(oXMLFrom, CONFIG_NODE_Backup & "KhoangThoiGianBackUp")) = "", "7", readFormFileConfig(oXMLFrom, CONFIG_NODE_Backup & "KhoangThoiGianBackUp"))
            Key_NhacNhoBackup = IIf(Trim(readFormFileConfig(oXMLFrom, CONFIG_NODE_Backup & "NhacNhoBackUp")) = "", "1", readFormFileConfig(oXMLFrom, CONFIG_NODE_Backup & "NhacNhoBackUp"))
            glbDateStartUse = readFormFileConfig(oXMLFrom, CONFIG_NODE_Backup & "DateStartUse")

            glbIPServer = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "IPServer")
            gsIsProxy = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "IsProxy")
            gsProxyAdd = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "ProxyAdd")
            gsProxyPort = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "ProxyPort")
            gsProxyUser = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "ProxyUser")
            gsProxyPassWord = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "ProxyPassWord")
            glbQueueOrTT = readFormFileConfig(oXMLFrom, CONFIG_NODE_DialUp & "QueueOrTT")


            glbEmailAuto = readFormFileConfig(oXMLFrom, CONFIG_NODE_Auto & "glbEmailAuto")
            glbIsEmailAuto = readFormFileConfig(oXMLFrom, CONFIG_NODE_Auto & "glbIsEmailAuto")
            glbIsMobileAuto = readFormFileConfig(oXMLFrom, CONFIG_NODE_Auto & "glbIsMobileAuto")
            glbMobileAuto = readFormFileConfig(oXMLFrom, CONFIG_NODE_Auto & "glbMobileAuto")
            glbTimeIntervalAuto = readFormFileConfig(oXMLFrom, CONFIG_NODE_Auto & "glbTimeIntervalAuto")

            ' For example "0" selects SQL Server, while the template's "1", any other text, or a
            ' missing node selects Access.
            isAccess = IIf(readFormFileConfig(oXMLFrom, CONFIG_NODE_Login & "cboMDS") = "0", False, True)
            ProductKey = readFormFileConfig(oXMLFrom, CONFIG_NODE_Key & "ProductKey")

            ' The document is written back as loaded; no missing nodes are added here.
            oXMLFrom.Save(AppStartupPath & "\" & CONFIG_FILE)

            ' Runs last so the font flags reflect the current system fonts before forms call
            ' SetTitleFont.
            checkFont()


        Catch ex As Exception
            Try
                ErrHandle(ex, "LoadApp")
            Catch exc As Exception

            End Try
        End Try
    End Sub


    ''' <summary>
    ''' Reads nothing from the registry and does not use Hive: the value comes from the settings
    ''' file at Root/REGISTRY/KEY/VALUENAME with both names uppercased, the layout RegWriteRegistry
    ''' creates. Example: Key "Login" and ValueName "Last" read Root/REGISTRY/LOGIN/LAST. A missing
    ''' node, or a name that is not a valid XML name, gives "".
    ''' </summary>
    Function RegReadRegistry(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            Dim oXMLFrom As New XmlDocument
            createFileConfigIfNotExists()
            oXMLFrom.Load(AppStartupPath & "\" & CONFIG_FILE)
            ValueName = "Root/REGISTRY/" & UCase(Key) & "/" & UCase(ValueName)
            Dim pNode As XmlNode = oXMLFrom.SelectSingleNode(ValueName)
            If pNode IsNot Nothing Then
                Return pNode.InnerText
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function
    'Lay gia tri kieu Binary
    Function RegReadRegistry_Binary(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String
        Try
            ' Starts at ClassesRoot so a hive outside the Select still has a root to open from.
            Dim oRegKey As RegistryKey = Microsoft.Win32.Registry.ClassesRoot
            Dim bValue() As Byte = Nothing
            Dim sTemp As String = ""
            Dim i As Long

            Select Case Hive
                Case RegistryHive.ClassesRoot
                    oRegKey = Microsoft.Win32.Registry.ClassesRoot

                Case RegistryHive.CurrentConfig
                    oRegKey = Microsoft.Win32.Registry.CurrentConfig

                Case RegistryHive.CurrentUser
                    oRegKey = Microsoft.Win32.Registry.CurrentUser

                Case RegistryHive.DynData
                    oRegKey = Microsoft.Win32.Registry.DynData

                Case RegistryHive.LocalMachine
                    oRegKey = Microsoft.Win32.Registry.LocalMachine

                Case RegistryHive.PerformanceData
                    oRegKey = Microsoft.Win32.Registry.PerformanceData

                Case RegistryHive.Users
                    oRegKey = Microsoft.Win32.Registry.Users

            End Select
            Dim okeyReg As RegistryKey = oRegKey.OpenSubKey(Key)
            If okeyReg IsNot Nothing Then
                bValue = okeyReg.GetValue(ValueName)
                ' GetValue has already copied the value into bValue, so the key can be closed
                ' before the bytes are formatted.
                okeyReg.Close()
            End If


            For i = 0 To bValue.Length - 1
                sTemp = sTemp & String.Format("{0:X2} ", bValue(i))
            Next
            Return sTemp


        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Stores a value in the settings file rather than the registry, under
    ''' Root/REGISTRY/SUBKEY/VALUENAME with names uppercased, creating each missing level in turn;
    ''' ParentKeyHive is not used. Value is converted to text implicitly. Returns True after saving,
    ''' or False on any error, such as a name that is not a valid XML element name, without a
    ''' dialog.
    ''' </summary>
    Function RegWriteRegistry(ByVal ParentKeyHive As RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean

        Try
            Dim oXMLDoc As New XmlDocument
            Dim oPNode As XmlNode
            Dim oNode As XmlNode
            Dim pNodeName As String

            createFileConfigIfNotExists()
            oXMLDoc.Load(AppStartupPath & "\" & CONFIG_FILE)

            pNodeName = "Root/" & UCase("Registry")
            oPNode = oXMLDoc.SelectSingleNode("Root")
            ' Each level is looked up before it is created, so repeated writes reuse the same
            ' elements instead of adding duplicates that SelectSingleNode would hide.
            oNode = oXMLDoc.SelectSingleNode(pNodeName)
            If oNode Is Nothing Then
                Dim newNode As XmlNode = oXMLDoc.CreateElement(UCase("Registry"))
                oPNode.AppendChild(newNode)
            End If

            pNodeName = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName)
            oPNode = oXMLDoc.SelectSingleNode("Root/" & UCase("Registry"))
            oNode = oXMLDoc.SelectSingleNode(pNodeName)
            If oNode Is Nothing Then
                Dim newNode As XmlNode = oXMLDoc.CreateElement(UCase(SubKeyName))
                oPNode.AppendChild(newNode)
            End If

            pNodeName = "Root/" & UCase("Registry") & "/" & UCase(SubKeyName) & "/" & UCase(ValueName)
            oPNode = oXMLDoc.SelectSingleNode("Root/" & UCase("Registry") & "/" & UCase(SubKeyName))
            oNode = oXMLDoc.SelectSingleNode(pNodeName)
            If oNode Is Nothing Then
                Dim newNode As XmlNode = oXMLDoc.CreateElement(UCase(ValueName))
                newNode.InnerText = Value
                oPNode.AppendChild(newNode)
            Else
                oNode.InnerText = Value
            End If
            oXMLDoc.Save(AppStartupPath & "\" & CONFIG_FILE)
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Turns a database NULL into "" and converts anything else to String implicitly; Nothing is
    ''' not DBNull, so it comes back as Nothing.
    ''' </summary>
    Function checkNullString(ByVal pr) As String
        If IsDBNull(pr) Then
            Return ""
        Else
            Return (pr)
        End If
    End Function
    ''' <summary>
    ''' Same for numbers, but NULL becomes the text "0", and the result is still a String.
    ''' </summary>
    Function checkNullNumber(ByVal pr) As String
        If IsDBNull(pr) Then
            Return "0"
        Else
            Return (pr)
        End If
    End Function

    ''' <summary>
    ''' OrElse stops before the string test when pr is DBNull. Nothing also counts as blank, since
    ''' VB compares Nothing equal to "", so DBNull, Nothing and "" all get DefaultValue. LoadApp
    ''' pairs it with readFormFileConfig, which returns "" for missing nodes.
    ''' </summary>
    Function checkEmtySetDefault(ByVal pr As Object, ByVal DefaultValue As String) As String
        If IsDBNull(pr) OrElse pr = "" Then
            Return DefaultValue
        Else
            Return (pr)
        End If
    End Function
    ''' <summary>
    ''' Cuts the year, month and day out of strDate at the positions where YYYY, MM and DD start in
    ''' the format, case-insensitively, and parses the joined year-month-day with DateValue; any
    ''' time part is dropped. With MsgDateFormat the cuts start at 0, 5 and 8. A format lacking one
    ''' of the tokens, or a date string too short for a cut, throws here uncaught.
    ''' </summary>
    Function StringToDate(ByVal strDate As String, ByVal strFormat As String) As DateTime
        Dim pr As String
        Dim yValue As String
        Dim mValue As String
        Dim dValue As String

        Dim normalizeFormat = strFormat.ToUpper()
        yValue = strDate.Substring(normalizeFormat.IndexOf("YYYY"), 4)
        mValue = strDate.Substring(normalizeFormat.IndexOf("MM"), 2)
        dValue = strDate.Substring(normalizeFormat.IndexOf("DD"), 2)

        pr = yValue & "-" & mValue & "-" & dValue

        Return DateValue(pr)

    End Function
    ''' <summary>
    ''' Rearranges day/month/year text around its first and last slash into year-month-day, copying
    ''' each part as is, so single-digit days or months stay unpadded. Text without a slash makes
    ''' Substring throw, uncaught here.
    ''' </summary>
    Function StrDateDDMMYYYYToStrDateYYYYMMDD(ByVal strDate As String) As String
        Dim yValue As String
        Dim mValue As String
        Dim dValue As String

        yValue = strDate.Substring(strDate.LastIndexOf("/") + 1)
        mValue = strDate.Substring(strDate.IndexOf("/") + 1, strDate.LastIndexOf("/") - strDate.IndexOf("/") - 1)
        dValue = strDate.Substring(0, strDate.IndexOf("/"))

        Return (yValue & "-" & mValue & "-" & dValue)

    End Function
    ''' <summary>
    ''' Writes a fresh settings file with empty nodes and the defaults 7, 1 and cboMDS 1, replacing
    ''' any file already there. The template has no Auto node and no DialUp/QueueOrTT node, so
    ''' LoadApp reads those settings as "" and writeToFileConfig cannot store them.
    ''' </summary>
    Public Sub CreateEUCSConfig()
        Dim oXMLDoc As New XmlDocument
        Dim mXMLData As String

        mXMLData = ""
        mXMLData = mXMLData & "<Root>"
        mXMLData = mXMLData & "<BackUp>"
        mXMLData = mXMLData & "<KhoangThoiGianBackUp>7</KhoangThoiGianBackUp>"
        mXMLData = mXMLData & "<NhacNhoBackUp>1</NhacNhoBackUp>"
        mXMLData = mXMLData & "<Directory></Directory>"
        mXMLData = mXMLData & "<Date></Date>"
        mXMLData = mXMLData & "<DateStartUse></DateStartUse>"
        mXMLData = mXMLData & "</BackUp>"

        mXMLData = mXMLData & "<HaiQuan>"
        mXMLData = mXMLData & "<MaHQ></MaHQ>"
        mXMLData = mXMLData & "<TenHQ></TenHQ>"
        mXMLData = mXMLData & "</HaiQuan>"

        mXMLData = mXMLData & "<Login>"
        mXMLData = mXMLData & "<cboMDS>1</cboMDS>"
        mXMLData = mXMLData & "<DataBaseName></DataBaseName>"
        mXMLData = mXMLData & "<DBServerName></DBServerName>"
        mXMLData = mXMLData & "<gsUserName></gsUserName>"
        mXMLData = mXMLData & "<txtDatabasePassword></txtDatabasePassword>"
        mXMLData = mXMLData & " <txtFileAccess></txtFileAccess>"
        mXMLData = mXMLData & "<UserID></UserID>"
        mXMLData = mXMLData & "<VanUserName></VanUserName>"
        mXMLData = mXMLData & "</Login>"

        mXMLData = mXMLData & "<UserInfo>"
        mXMLData = mXMLData & "<DiaChiDNGC></DiaChiDNGC>"
        mXMLData = mXMLData & "<DiaChiDNGCCurr></DiaChiDNGCCurr>"
        mXMLData = mXMLData & " <DT_NLH></DT_NLH>"
        mXMLData = mXMLData & " <DTFAXDNGC></DTFAXDNGC>"
        mXMLData = mXMLData & "<DTFAXDNGCCurr></DTFAXDNGCCurr>"
        mXMLData = mXMLData & "<EMail></EMail>"
        mXMLData = mXMLData & "<Key_MADN></Key_MADN>"
        mXMLData = mXMLData & "<Key_MADNCurr></Key_MADNCurr>"
        mXMLData = mXMLData & "<Key_TenDN></Key_TenDN>"
        mXMLData = mXMLData & " <Key_TenDNCurr></Key_TenDNCurr>"
        mXMLData = mXMLData & "<LaDaiLy></LaDaiLy>"
        mXMLData = mXMLData & "<NguoiLH></NguoiLH>"
        mXMLData = mXMLData & "</UserInfo>"
        mXMLData = mXMLData & "<Key>"
        mXMLData = mXMLData & "<ProductKey></ProductKey>"
        mXMLData = mXMLData & "</Key>"
        mXMLData = mXMLData & "<DialUp>"
        mXMLData = mXMLData & "<IPServer></IPServer>"
        mXMLData = mXMLData & "<IsProxy></IsProxy>"
        mXMLData = mXMLData & "<ProxyAdd></ProxyAdd>"
        mXMLData = mXMLData & "<ProxyPort></ProxyPort>"
        mXMLData = mXMLData & "<ProxyUser></ProxyUser>"
        mXMLData = mXMLData & "<ProxyPassWord></ProxyPassWord>"
        mXMLData = mXMLData & "</DialUp>"

        mXMLData = mXMLData & "</Root>"

        oXMLDoc.LoadXml(mXMLData)
        oXMLDoc.Save(AppStartupPath & "\" & CONFIG_FILE)

    End Sub


    ''' <summary>
    ''' Sets the text of an existing node; if nameNode matches nothing, oNode is Nothing and the
    ''' exception is swallowed, so the value is dropped silently. Only the in-memory document
    ''' changes; the caller must Save.
    ''' </summary>
    Public Sub writeToFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String, ByVal valueNode As String)
        Try
            Dim oNode As XmlNode = oXml.SelectSingleNode(nameNode)
            oNode.InnerText = valueNode
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the node's text, or "" when the path matches nothing or is not valid XPath.
    ''' </summary>
    Public Function readFormFileConfig(ByVal oXml As XmlDocument, ByVal nameNode As String) As String
        Try
            Dim oNode As XmlNode = oXml.SelectSingleNode(nameNode)
            Return oNode.InnerText
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' An existing file is kept as is even if it lacks nodes the template would have.
    ''' </summary>
    Public Sub createFileConfigIfNotExists()
        If Not FileIO.FileSystem.FileExists(AppStartupPath & "\" & CONFIG_FILE) Then
            CreateEUCSConfig()
        End If
    End Sub
    ''' <summary>
    ''' Starts the program or file at path with a normal window and returns at once; Close only
    ''' releases this Process object's handle and leaves the started process running.
    ''' </summary>
    Public Sub CallProcess(ByVal path As String)

        Dim pro As New System.Diagnostics.Process()
        Try

            pro.StartInfo.FileName = path
            pro.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            pro.Start()
            pro.Close()

        Catch ex As Exception
            Try
                ErrHandle(ex, "CallProcess")
            Catch exc As Exception

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Kills every running process whose name matches, given without the ".exe" extension. If one
    ''' Kill throws, the loop stops there, later matches keep running, and ErrHandle is called
    ''' without an inner Try.
    ''' </summary>
    Public Sub KillProcess(ByVal name As String)
        Try
            Dim proList() As System.Diagnostics.Process
            proList = System.Diagnostics.Process.GetProcessesByName(name)
            For Each proc As Process In proList
                proc.Kill()
            Next

        Catch ex As Exception
            ErrHandle(ex, "KillProcess")
        End Try
    End Sub

    ''' <summary>
    ''' Formats a value for an XML message by type. Text is trimmed and has &amp;, &gt; and &lt;
    ''' escaped; &amp; goes first so the ampersands of the new entities are not escaped again, e.g.
    ''' A&amp;B&lt;C becomes A&amp;amp;B&amp;lt;C. Numbers pass through if IsNumeric accepts them,
    ''' otherwise "" for NumericType and "0" for NumericType0. Any other type value returns "".
    ''' </summary>
    Function XMLData(ByVal Value As String, ByVal varDataType As MyDataType) As String

        XMLData = ""
        Select Case varDataType
            Case MyDataType.StringType
                If Len(Value) > 0 Then
                    XMLData = Trim(Value)
                    XMLData = Replace(XMLData, "&", "&amp;")
                    XMLData = Replace(XMLData, ">", "&gt;")
                    XMLData = Replace(XMLData, "<", "&lt;")
                Else
                    XMLData = ""
                End If
            Case MyDataType.NumericType
                If IsNumeric(Value) Then
                    XMLData = Value
                Else
                    XMLData = ""
                End If
            Case MyDataType.DateType
                ' Value must pass IsDate and also have year, month and day at positions 0, 5 and 8
                ' for StringToDate. The returned Date is converted back to String implicitly, so
                ' the output follows the current culture's short date format rather than
                ' MsgDateFormat.
                If IsDate(Value) Then XMLData = StringToDate(Value, MsgDateFormat)

            Case MyDataType.NumericType0
                If IsNumeric(Value) Then
                    XMLData = Value
                Else
                    XMLData = 0
                End If
        End Select

    End Function


    ''' <summary>
    ''' Takes the place of the standard MsgBox for every call inside this class, showing frmMsgBox
    ''' modally with the message, a style and a default button, and returns the button chosen as
    ''' frm.ResultMessage. The title goes through SetTitleFont like any other form.
    ''' </summary>
    Public Function MsgBox(ByVal Message As String, ByVal StyleMessage As Long, Optional ByVal DefaultCommand As Long = 0) As Long


        Dim frm As New frmMsgBox
        frm.Message = Message
        frm.StyleMessage = StyleMessage
        frm.DefaultCommand = DefaultCommand


        SetTitleFont(frm)
        frm.ShowDialog()
        Return frm.ResultMessage

    End Function

    ''' <summary>
    ''' Sets the title and tooltip conversion flags from the fonts Windows stores for captions and
    ''' status text. Each binary font value is turned into hex, back into characters with zero bytes
    ''' dropped, uppercased and searched for a font name; the listed fonts set the Unicode flag,
    ''' Trebuchet MS also sets the TCVN3 flag, and the final Else, which also covers an unreadable
    ''' value, clears both.
    ''' </summary>
    Public Sub checkFont()
        Dim sTemp As String
        sTemp = RegReadRegistry_Binary(RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "CaptionFont")
        sTemp = hex2ascii(sTemp)
        sTemp = sTemp.ToUpper


        If sTemp.IndexOf("TAHOMA") > 0 Then

            glbIsFontUnicode_FormTitle = True

        ElseIf sTemp.IndexOf("TIMES NEW ROMAN") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sTemp.IndexOf("ARIAL") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sTemp.IndexOf("MICROSOFT SAN") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sTemp.IndexOf("SEGOE UI") > 0 Then
            glbIsFontUnicode_FormTitle = True
        ElseIf sTemp.IndexOf("TREBUCHET MS") > 0 Then
            glbIsFontUnicodeTCVN3_FormTitle = True
            glbIsFontUnicode_FormTitle = True
        Else
            glbIsFontUnicode_FormTitle = False
            glbIsFontUnicodeTCVN3_FormTitle = False
        End If

        ' Same test for the status font, which drives the tooltip flags.
        sTemp = RegReadRegistry_Binary(RegistryHive.CurrentUser, "Control Panel\Desktop\WindowMetrics", "StatusFont")
        sTemp = hex2ascii(sTemp)
        sTemp = sTemp.ToUpper


        If sTemp.IndexOf("TAHOMA") > 0 Then

            glbIsFontUnicode_ToolTip = True

        ElseIf sTemp.IndexOf("TIMES NEW ROMAN") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sTemp.IndexOf("ARIAL") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sTemp.IndexOf("MICROSOFT SAN") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sTemp.IndexOf("SEGOE UI") > 0 Then
            glbIsFontUnicode_ToolTip = True
        ElseIf sTemp.IndexOf("TREBUCHET MS") > 0 Then
            glbIsFontUnicodeTCVN3_ToolTip = True
            glbIsFontUnicode_ToolTip = True
        Else
            glbIsFontUnicode_ToolTip = False
            glbIsFontUnicodeTCVN3_ToolTip = False
        End If
    End Sub
    ''' <summary>
    ''' When the caption flag is off, converts a form's title with FontUnicode2TCVN. The message and
    ''' error forms are converted every time; other forms on their first call, recorded by name in
    ''' ArrForm, on every call if they are MDI children, or again when isTitleChange says the caller
    ''' set a new title. With both caption flags set, diacritics are removed instead. Errors are
    ''' swallowed.
    ''' </summary>
    Public Sub SetTitleFont(ByVal frm As System.Windows.Forms.Form, Optional ByVal isTitleChange As Boolean = False)

        Try
            If Not glbIsFontUnicode_FormTitle Then
                If frm.Name = "frmHoiDeTiepTuc" Or frm.Name = "frmMsgBox" Or frm.Name = "frmShowMessage" Or frm.Name = "frmSendError" Or frm.Name = "frmErrHandle" Then
                    frm.Text = FontUnicode2TCVN(frm.Text)

                ElseIf Not ArrForm.Contains(frm.Name) Or frm.IsMdiChild Then
                    frm.Text = FontUnicode2TCVN(frm.Text)
                    ' The title is converted before Add, so for an MDI child already in ArrForm
                    ' the duplicate key makes Add throw after the conversion is done, and the
                    ' empty Catch hides it.
                    ArrForm.Add(frm.Name, frm.Name)
                ElseIf ArrForm.Contains(frm.Name) And isTitleChange Then
                    frm.Text = FontUnicode2TCVN(frm.Text)

                End If
            End If
            If glbIsFontUnicode_FormTitle And glbIsFontUnicodeTCVN3_FormTitle Then
                frm.Text = FontUnicode2Unsigned(frm.Text)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' When the status font flag is off, converts the tooltip text of each item on the form's
    ''' top-level ToolStrip controls with FontUnicode2TCVN. The type is compared by exact name, so
    ''' MenuStrip, StatusStrip and strips nested in other containers are skipped, and nothing
    ''' records a form already done, so a second call converts again.
    ''' </summary>
    Public Sub SetToolTipFont(ByVal frm As System.Windows.Forms.Form)
        If Not glbIsFontUnicode_ToolTip Then
            For Each ctl In frm.Controls
                Dim ctlType As String = ctl.GetType().ToString()

                Select Case ctlType
                    Case "System.Windows.Forms.ToolStrip"
                        For i As Integer = 0 To ctl.items.count - 1
                            ctl.items(i).toolTipText = FontUnicode2TCVN(ctl.items(i).tooltiptext)
                        Next
                End Select
            Next


        End If

    End Sub
    ''' <summary>
    ''' Turns the spaced hex from RegReadRegistry_Binary into characters: "00" pairs are removed
    ''' first, then spaces, then each remaining pair becomes one character. Example: "54 00 61 00 "
    ''' becomes "54 61 ", then "5461", then "Ta". Zeros go before spaces because, with spaces gone,
    ''' a pair like "10 0A" would read as "100A" and the "00" would cut across two bytes.
    ''' </summary>
    Private Function hex2ascii(ByVal hextext As String) As String
        Dim strresult As String, i As Integer
        Dim strtemp As String
        strresult = hextext
        strresult = strresult.Replace("00", "")
        strresult = strresult.Replace(" ", "")
        hex2ascii = ""
        For i = 1 To Len(strresult) Step 2
            strtemp = Mid(strresult, i, 2)
            hex2ascii = hex2ascii & Chr(Val("&h" & strtemp))
        Next i

    End Function
    ''' <summary>
    ''' Mirrors the form's MenuStrip items, three levels deep, into SYSAPPMENU keyed by item name,
    ''' then deletes stored menus the form no longer has, sets MenuBar for a fixed set of codes and
    ''' rebuilds the user and group permission rows. The first pass only counts items to size
    ''' arrMenu; the second writes each item in tree order, so a parent named in a child's Tag
    ''' already has its row when the child is written. Needs an open glbConn.
    ''' </summary>
    Public Sub insertMenu(ByVal frm As System.Windows.Forms.Form)
        Dim arrMenu() As String
        Dim i As Integer = 0
        Dim ds As DataSet
        Dim blnCheck As Boolean = False
        Dim j As Integer
        Dim parentID As Integer
        For Each ctl In frm.Controls
            Dim ctlType As String = ctl.GetType().ToString()

            Select Case ctlType
                Case "System.Windows.Forms.MenuStrip"
                    ' Top-level entries are all counted, while deeper levels count only
                    ' ToolStripMenuItem, matching what the second pass stores, so separators below
                    ' the top never take a slot.
                    For Each item In ctl.Items
                        i = i + 1
                        For Each itemSub In item.DropDownItems
                            Dim itemSubType As String = itemSub.GetType().ToString()
                            If itemSubType = "System.Windows.Forms.ToolStripMenuItem" Then
                                i = i + 1

                                For Each itemSub2 In itemSub.DropDownItems
                                    Dim itemSubType2 As String = itemSub2.GetType().ToString()

                                    If itemSubType2 = "System.Windows.Forms.ToolStripMenuItem" Then
                                        i = i + 1

                                    End If
                                Next
                            End If
                        Next

                    Next
            End Select
        Next

        ' ReDim sizes by upper bound, so the array has one slot more than the items; that slot
        ' stays Nothing, and Trim turns it into "" in the later compare.
        ReDim arrMenu(i)
        i = 0
        For Each ctl In frm.Controls
            Dim ctlType As String = ctl.GetType().ToString()

            Select Case ctlType
                Case "System.Windows.Forms.MenuStrip"
                    For Each item In ctl.Items
                        arrMenu(i) = Trim(item.Name)
                        i = i + 1
                        ' The Tag holds the MenuCode of the parent; blank means a root with
                        ' ParentID 0, and a code with no row yet also gives 0 through GetMenuID.
                        If Trim(item.tag) = "" Then
                            parentID = 0
                        Else
                            parentID = GetMenuID(item.tag)
                        End If

                        ' CheckMenu returns 0 when no row has this code, which chooses insert;
                        ' otherwise the row is updated in place so its MenuID and the permission
                        ' rows tied to it survive.
                        If CheckMenu(item.Name) = 0 Then
                            If Not isAccess Then
                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) " &
                                    "Values(N'" & Replace(Trim(item.text), "'", "''") & "', 'frm'," & parentID & ", N'" & Replace(Trim(item.Name), "'", "''") & "')"
                            Else
                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) " &
                                "Values('" & Replace(Trim(item.text), "'", "''") & "', 'frm'," & parentID & ", '" & Replace(Trim(item.Name), "'", "''") & "')"
                            End If
                        Else
                            If Not isAccess Then
                                ' CheckMenu writes strSQL itself, but it runs while this
                                ' expression is built, before the assignment, so the finished
                                ' UPDATE is what strSQL holds when SQLExecuteSQL runs.
                                strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(item.Text), "'", "''") &
                                "', ParentID = " & parentID & ", MenuCode = N'" & Replace(Trim(item.Name), "'", "''") & "' Where MenuID = " & CheckMenu(item.Name)
                            Else
                                strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(item.Text), "'", "''") &
                                "', ParentID = " & parentID & ", MenuCode = '" & Replace(Trim(item.Name), "'", "''") & "' Where MenuID = " & CheckMenu(item.Name)
                            End If
                        End If

                        SQLExecuteSQL(strSQL)

                        For Each itemSub In item.DropDownItems
                            Dim itemSubType As String = itemSub.GetType().ToString()

                            If itemSubType = "System.Windows.Forms.ToolStripMenuItem" Then
                                arrMenu(i) = Trim(itemSub.name)
                                i = i + 1
                                If Trim(itemSub.tag) = "" Then
                                    parentID = 0
                                Else
                                    parentID = GetMenuID(itemSub.tag)
                                End If
                                If CheckMenu(itemSub.Name) = 0 Then
                                    If Not isAccess Then
                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) " &
                                            "Values(N'" & Replace(Trim(itemSub.text), "'", "''") & "', 'frm'," & parentID & ", N'" & Replace(Trim(itemSub.Name), "'", "''") & "')"
                                    Else
                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) " &
                                        "Values('" & Replace(Trim(itemSub.text), "'", "''") & "', 'frm'," & parentID & ", '" & Replace(Trim(itemSub.Name), "'", "''") & "')"
                                    End If
                                Else
                                    If Not isAccess Then
                                        strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(itemSub.Text), "'", "''") &
                                         "', ParentID = " & parentID & ", MenuCode = N'" & Replace(Trim(itemSub.Name), "'", "''") & "' Where MenuID = " & CheckMenu(itemSub.Name)
                                    Else
                                        strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(itemSub.Text), "'", "''") &
                                        "', ParentID = " & parentID & ", MenuCode = '" & Replace(Trim(itemSub.Name), "'", "''") & "' Where MenuID = " & CheckMenu(itemSub.Name)
                                    End If
                                End If

                                SQLExecuteSQL(strSQL)

                                For Each itemSub2 In itemSub.DropDownItems
                                    Dim itemSubType2 As String = itemSub2.GetType().ToString()

                                    If itemSubType2 = "System.Windows.Forms.ToolStripMenuItem" Then
                                        arrMenu(i) = Trim(itemSub2.Name)
                                        i = i + 1
                                        If Trim(itemSub2.tag) = "" Then
                                            parentID = 0
                                        Else
                                            parentID = GetMenuID(itemSub2.tag)
                                        End If

                                        If CheckMenu(itemSub2.Name) = 0 Then
                                            If Not isAccess Then
                                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) " &
                                                    "Values(N'" & Replace(Trim(itemSub2.text), "'", "''") & "', 'frm'," & parentID & ", N'" & Replace(Trim(itemSub2.Name), "'", "''") & "')"
                                            Else
                                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) " &
                                                "Values('" & Replace(Trim(itemSub2.text), "'", "''") & "', 'frm'," & parentID & ", '" & Replace(Trim(itemSub2.Name), "'", "''") & "')"
                                            End If
                                        Else
                                            If Not isAccess Then
                                                ' At this depth the update sets only the name and
                                                ' parent, leaving the stored MenuCode as it is.
                                                strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(itemSub2.Text), "'", "''") &
                                                "', ParentID = " & parentID & " Where MenuID = " & CheckMenu(itemSub2.Name)
                                            Else
                                                strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(itemSub2.Text), "'", "''") &
                                                "', ParentID = " & parentID & " Where MenuID = " & CheckMenu(itemSub2.Name)
                                            End If
                                        End If

                                        SQLExecuteSQL(strSQL)

                                    End If
                                Next
                            End If
                        Next

                    Next
            End Select
        Next




        ' Every stored menu whose code is not in arrMenu is treated as removed from the form; the
        ' comparison trims both sides.
        strSQL = "Select Menuid, Menucode from SYSAPPMENU"
        ds = SQLOpenDataSet(strSQL, "Menu")
        If ds.Tables(0).Rows.Count > 0 Then
            Dim menuid As Long
            Dim menuCode As String
            For j = 0 To ds.Tables(0).Rows.Count - 1
                menuid = ds.Tables(0).Rows(j).Item("Menuid").ToString
                menuCode = Trim(ds.Tables(0).Rows(j).Item("Menucode").ToString)
                blnCheck = False
                For i = 0 To arrMenu.Length - 1
                    If menuCode = Trim(arrMenu(i)) Then
                        blnCheck = True
                        Exit For
                    End If
                Next

                ' Link rows in SYSAPPMENU_USER and SYSAPPMENU_GROUP are deleted first, then the
                ' menu row they point to.
                If Not blnCheck Then
                    strSQL = "Delete from SYSAPPMENU_USER Where MenuId = " & menuid
                    SQLExecuteSQL(strSQL)

                    strSQL = "Delete from SYSAPPMENU_GROUP Where MenuId = " & menuid
                    SQLExecuteSQL(strSQL)

                    strSQL = "Delete from SYSAPPMENU Where MenuId = " & menuid
                    SQLExecuteSQL(strSQL)
                End If

                ' These fixed codes tie certain menus to named toolbar entries through MenuBar;
                ' other kept menus keep whatever MenuBar they had.
                If blnCheck Then
                    If menuCode = "mnu1DKMTKNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolToKhaiNhap' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If

                    If menuCode = "mnu2TimtokhaiNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolTimToKhaiNhap' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If
                    If menuCode = "mnu3DKMTKXK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolToKhaiXuat' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If

                    If menuCode = "mnu4TimtokhaiXK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolTimToKhaiXuat' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If

                    If menuCode = "mnu1BaocaoTKXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoHang' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If
                    If menuCode = "mnu2BaocaoTonghangXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoTongHang' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If
                    If menuCode = "mnu3BaocaoChitiethangXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoHangChiTiet' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If

                    If menuCode = "mnu5QuanlyTK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolQuanLyTK' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If
                    If menuCode = "mnu22SaoluuDL" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBackup' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If

                    If menuCode = "mnu25KhoaCT" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolKhoaChuongTrinh' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If

                    If menuCode = "mnu1Hepl" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolHelp' Where Menuid = " & menuid
                        SQLExecuteSQL(strSQL)
                    End If
                End If
            Next
        End If

        UpdateSYSAPPMENU_USER()
        UpdateSYSAPPMENU_GROUP()
    End Sub

    ''' <summary>
    ''' Finds the MenuID for a menu code, comparing against the uppercased name while rows store
    ''' names as written, so a match depends on the database comparing text without case. No row
    ''' gives 0; an error shows the message box and the function returns its default 0.
    ''' </summary>
    Private Function CheckMenu(ByVal menuName As String) As Long
        Try
            strSQL = "Select MenuID From SYSAPPMENU Where MenuCode = '" & Replace(UCase(menuName), "'", "''") & "'"
            Dim menuID As Long = SQLExecuteScalar(strSQL)
            ' A Long in a condition counts any nonzero ID as True.
            If menuID Then
                Return menuID
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as CheckMenu, used for the parent code taken from an item's Tag.
    ''' </summary>
    Private Function GetMenuID(ByVal menuName As String) As Long
        Try
            strSQL = "Select MenuID From SYSAPPMENU Where MenuCode = '" & Replace(UCase(menuName), "'", "''") & "'"
            Dim menuID As Long = SQLExecuteScalar(strSQL)
            If menuID Then
                Return menuID
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Keeps SYSAPPMENU_USER consistent with the users and menus tables. When SYSAPPUSER has no
    ''' rows, all links are removed. Otherwise links to missing users or menus are removed, and
    ''' every menu with no link at all gets one row per user with IsAccess, Created, Edited,
    ''' Deleted, IsView set to 1,0,1,0,1. The test is on MenuID alone: with menu 1 linked only to
    ''' user A, a new user B gets no row for menu 1, while a new menu 2 gets rows for A and B.
    ''' </summary>
    Private Sub UpdateSYSAPPMENU_USER()
        If Not CheckTable("SYSAPPUSER") Then
            strSQL = "Delete from SYSAPPMENU_USER"
            SQLExecuteSQL(strSQL)
            Return
        End If

        strSQL = "Delete from SYSAPPMENU_USER Where UserID not in (Select UserID From SYSAPPUSER)"
        SQLExecuteSQL(strSQL)

        strSQL = "Delete from SYSAPPMENU_USER Where MenuID not in (Select MenuID From SYSAPPMENU)"
        SQLExecuteSQL(strSQL)

        strSQL = "Insert into SYSAPPMENU_USER(MenuID, UserID, IsAccess, Created, Edited, Deleted, IsView) Select MenuID, UserID, 1,0,1,0,1 From SYSAPPMENU, SYSAPPUSER Where MenuID not in (Select MenuID From SYSAPPMENU_USER)"
        SQLExecuteSQL(strSQL)
    End Sub

    ''' <summary>
    ''' Same upkeep for SYSAPPMENU_GROUP against SYSAPPUSERGROUP, with the same per-menu rule for
    ''' inserts.
    ''' </summary>
    Private Sub UpdateSYSAPPMENU_GROUP()
        If Not CheckTable("SYSAPPUSERGROUP") Then
            strSQL = "Delete from SYSAPPMENU_GROUP"
            SQLExecuteSQL(strSQL)
            Return
        End If

        strSQL = "Delete from SYSAPPMENU_GROUP Where UserGroupID not in (Select UserGroupID From SYSAPPUSERGROUP)"
        SQLExecuteSQL(strSQL)

        strSQL = "Delete from SYSAPPMENU_GROUP Where MenuID not in (Select MenuID From SYSAPPMENU)"
        SQLExecuteSQL(strSQL)

        strSQL = "Insert into SYSAPPMENU_GROUP(MenuID, UserGroupID, IsAccess, Created, Edited, Deleted, IsView) Select MenuID, UserGroupID, 1,0,1,0,1 From SYSAPPMENU, SYSAPPUSERGROUP Where MenuID not in (Select MenuID From SYSAPPMENU_GROUP)"
        SQLExecuteSQL(strSQL)
    End Sub

    ''' <summary>
    ''' True only when the table has at least one row, not merely when it exists. A missing table
    ''' makes SQLOpenDataSet report the error and return Nothing, and the Tables access then throws
    ''' to the caller.
    ''' </summary>
    Public Function CheckTable(ByVal TableName As String) As Boolean
        Dim ds As DataSet
        strSQL = "Select * From " & TableName
        ds = SQLOpenDataSet(strSQL, TableName)
        If ds.Tables(0).Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub WaitSeconds(ByVal prTime As Integer)
        Dim intCount As Integer = 0
        Dim secondOld As Integer = Second(Now)

        Do While (True)

            ' The loop exits only when the counter equals prTime, so prTime must be zero or more.
            ' It busy-waits on the calling thread. The first tick comes at the next change of
            ' second, so the wait lasts between prTime-1 and prTime seconds.
            If intCount = prTime Then
                Exit Do
            Else
                ' The test is inequality, so the wrap from second 59 to 0 still counts as a tick.
                If secondOld <> Second(Now) Then
                    secondOld = Second(Now)
                    intCount = intCount + 1

                End If
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Returns the second and third characters of a customs office code: the code of the given
    ''' declaration when the ID is above 0, else Key_MaHQCurr. With the default "E03E" the result is
    ''' "03". An ID with no DtokhaiMD row throws at Rows(0), uncaught here.
    ''' </summary>
    Public Function getCucHQ(ByVal KEY_DTOKHAIMDID As Long) As String
        Dim KEY_MA_HQ As String
        If KEY_DTOKHAIMDID > 0 Then
            Dim row As DataTable = SQLOpenDataTable("SELECT MA_HQ FROM DtokhaiMD WHERE [_DtokhaiMDID]=" & KEY_DTOKHAIMDID, "DtokhaiMD")
            KEY_MA_HQ = row.Rows(0).Item("MA_HQ")
        Else
            KEY_MA_HQ = Key_MaHQCurr
        End If
        ' Mid is 1-based and Trim runs first, so leading spaces do not shift the cut.
        getCucHQ = Mid(Trim(KEY_MA_HQ), 2, 2)
    End Function

End Class
