''' <summary>
''' Character helpers.
''' </summary>
Public Class Cls_FuncChar

    ''' <summary>
    '''   文字列の置換
    ''' </summary>
    ''' <param name="strText">対象文字列</param>
    ''' <param name="strFindChar">置換前の文字</param>
    ''' <param name="strChangeChar">置換後の文字</param>
    ''' <returns>全ての該当箇所を置換した文字列</returns>
    Public Function Change_CharToChar(strText As String, strFindChar As String, strChangeChar As String) As String
        On Error GoTo errHandler

        Return Replace(strText, strFindChar, strChangeChar)
        Exit Function
errHandler:
        ShowMsg_OnError(Err.Number, Err.Description, "(Cls_FuncChar)-[Change_CharToChar]")
    End Function

End Class
