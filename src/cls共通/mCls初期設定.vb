Namespace cls共通

    ''' <summary>共通初期設定（INI\初期設定.xml を XmlSerializer で読み書きする）</summary>
    Public Class mCls初期設定
        ''' <summary>
        ''' Every setting is a String, so XmlSerializer writes each as text; numeric ones are
        ''' converted by callers, as Val does for XmlPrintNo.
        ''' </summary>
        Public Xml会社, Xml店舗, Xml名称, Xml端末, Xml端末名称, Xml担当者, Xml複数起動, Xmlオラクル As String
        Public XmlCSV_READ_PATH, XmlCSV_READ_PATHLast, XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH, XmlCSV_WRITE_PATHLast, XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH, XmlPDF_PATH, XmlLOG_PATH, XmlLOG As String
        Public Xml端末Level, Xml担当Level, XmlメンテMode, Xml実行チェック, XmlSuperPassWord As String
        Public XmlPrintNo, Xml検索, Xml処理店舗, Xmlプリンター, Xml週開始曜日, XmlTotalPage As String
    End Class

End Namespace
