Imports System.Data.OracleClient
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Namespace cls共通

    ''' <summary>共通処理（初期設定・DB接続・サーバー日付・メッセージ・CSV/PDF ファイル選択と書込み）</summary>
    Public Class mCls共通DB
        ''' <summary>
        ''' Base folder; mstr初期設定_File adds "\INI\初期設定.xml", so it should not end with a backslash.
        ''' </summary>
        Public mstrPATH As String
        Public mcnnMate As OracleConnection
        Public Xml初期設定 As New mCls初期設定
        Public mintSYSDATE, mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        Public mstrCSV_Write_Title, mstrCSV_Write_Path, mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter, mstrCSV_Write_Filter_Chk, mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer
        ''' <summary>
        ''' Taken from XmlPrintNo through Val in pfc共通開始.
        ''' </summary>
        Public mintPrintSEQ_999 As Integer

        Private ReadOnly mencSJIS As Encoding = Encoding.GetEncoding("Shift_JIS")

#Region "開始・終了"
        Private ReadOnly Property mstr初期設定_File As String
            Get
                Return mstrPATH & "\INI\初期設定.xml"
            End Get
        End Property

        ''' <summary>初期設定を読み込む。読めなければ False</summary>
        Public Function pfc共通開始(ByVal objPara As Object) As Boolean
            ' A missing file or bad XML returns False and leaves Xml初期設定 as it was.
            Try
                Using sr As New StreamReader(mstr初期設定_File, mencSJIS)
                    Xml初期設定 = CType(New XmlSerializer(GetType(mCls初期設定)).Deserialize(sr), mCls初期設定)
                End Using
            Catch ex As Exception
                Return False
            End Try
            gstrName = Xml初期設定.Xml名称
            ' Val reads leading digits and gives 0 for text without them, e.g. "12a" gives 12.
            mintPrintSEQ_999 = Val(Xml初期設定.XmlPrintNo)
            ' Logging depends on XmlLOG, so it can only run after the settings are loaded.
            subLog_Write("開始")
            Return True
        End Function

        ''' <summary>初期設定を書き戻し、終了ログを出す</summary>
        Public Sub psb共通終了()
            ' Overwrites the settings file with the current values, so changes made to Xml初期設定
            ' during the run are saved.
            Using sw As New StreamWriter(mstr初期設定_File, False, mencSJIS)
                Call New XmlSerializer(GetType(mCls初期設定)).Serialize(sw, Xml初期設定)
            End Using
            subLog_Write("終了")
        End Sub

        Private Sub subLog_Write(ByVal strText As String)
            ' Only the value "1" turns logging on.
            If Xml初期設定.XmlLOG <> "1" Then Exit Sub
            ' One Shift_JIS log per program ID in the log folder, appended one line per event with
            ' a timestamp.
            File.AppendAllText(Path.Combine(Xml初期設定.XmlLOG_PATH, gstrPGMID & ".log"),
                               Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & gstrPGMID & " " & strText & vbNewLine, mencSJIS)
        End Sub
#End Region

#Region "DB"
        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from the settings; any failure, whether building or
                ' opening, returns False.
                mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>サーバー日付（yyyyMMdd）と時刻（HHmmss）を取得する</summary>
        Public Sub pfcGetSysdate()
            ' DUAL gives one row; Oracle formats both values as digits, so CInt drops a leading
            ' zero in the time, e.g. 093005 gives 93005.
            Dim dr As OracleDataReader = New OracleCommand("SELECT TO_CHAR(SYSDATE,'YYYYMMDD'), TO_CHAR(SYSDATE,'HH24MISS') FROM DUAL", mcnnMate).ExecuteReader()
            dr.Read()
            mintSYSDATE = CInt(dr(0))
            mintSYSDATE_Time = CInt(dr(1))
            dr.Close()
        End Sub

        ''' <summary>メッセージ intFrom（～intTo）の文言を mstrMsg_1 へ。無ければ False</summary>
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            ' ExecuteScalar takes the first column of the first row, so with ORDER BY the lowest
            ' message number in the range wins.
            Dim cmd As New OracleCommand("SELECT MSG1 FROM MSG WHERE MSGNO BETWEEN :MSGF AND :MSGT ORDER BY MSGNO", mcnnMate)
            cmd.Parameters.AddWithValue("MSGF", intFrom)
            cmd.Parameters.AddWithValue("MSGT", intTo)
            Dim objMsg As Object = cmd.ExecuteScalar()
            ' No row gives Nothing and a null MSG1 gives DBNull; both leave mstrMsg_1 unchanged.
            If objMsg Is Nothing OrElse IsDBNull(objMsg) Then Return False
            mstrMsg_1 = CStr(objMsg)
            Return True
        End Function
#End Region

#Region "CSV・PDF ファイル"
        ''' <summary>
        ''' 保存先の選択。mintCSV_Write_Status 0:選択済 1:キャンセル 2:拡張子違い 9:書込不可
        ''' </summary>
        Public Sub pfcCSV_Write_Main()
            ' Cleared first so that a cancelled or rejected choice leaves no file name behind.
            mstrCSV_Write_File_Name = ""
            Using dlg As New SaveFileDialog With {.Title = mstrCSV_Write_Title, .InitialDirectory = mstrCSV_Write_Path,
                                                  .FileName = mstrCSV_Write_Name, .Filter = mstrCSV_Write_Filter, .AddExtension = False}
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 1
                    Exit Sub
                End If
                mstrCSV_Write_File_Name = dlg.FileName
            End Using
            ' The name must end with the check text, ignoring case, so ".csv" accepts "A.CSV".
            If Not mstrCSV_Write_File_Name.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then
                mintCSV_Write_Status = 2
                Exit Sub
            End If
            Try
                ' Opening for write tests access without truncating; a file that did not exist was
                ' created by the test, so it is deleted again.
                Dim bln有 As Boolean = File.Exists(mstrCSV_Write_File_Name)
                File.Open(mstrCSV_Write_File_Name, FileMode.OpenOrCreate, FileAccess.Write).Close()
                If Not bln有 Then File.Delete(mstrCSV_Write_File_Name)
            Catch ex As Exception
                mintCSV_Write_Status = 9
                Exit Sub
            End Try
            ' The folder is remembered so the next dialog opens there.
            mstrCSV_Write_Path = Path.GetDirectoryName(mstrCSV_Write_File_Name)
            mintCSV_Write_Status = 0
        End Sub

        ''' <summary>選択したファイルへ 1 行書く（blnAppend False:新規 True:追加）。I/O エラーで False</summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
            Try
                ' A new writer per call: False overwrites the file, True appends, and each text is
                ' written with CRLF in Shift_JIS.
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, mencSJIS)
                    sw.Write(strText & vbCrLf)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

    End Class

End Namespace
